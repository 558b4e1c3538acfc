''' <summary>The system master M_SYSTM: one row a company.</summary>
Public Class clsSYSTM

    ''' <summary>
    ''' One company's row; fncシステム_get fills every field but mintKAISYA, which the caller sets
    ''' beforehand as the key.
    ''' </summary>
    Public Structure SYSTM
        Dim mintKAISYA As Integer
        Dim mintHAJIME As Integer
        Dim mintSIME As Integer
        Dim mstrNM As String
        Dim mstrADDR1 As String
        Dim mstrADDR2 As String
        Dim mstrTEL As String
    End Structure

    Public mcnnMate As OracleConnection
    ''' <summary>
    ''' Index 0 is the current row: it carries the key into fncシステム_get and holds its result.
    ''' </summary>
    Public mudtSYSTM(0) As SYSTM

    Public Sub subシステム_Clear_All()
        ' The key goes back to 0 with the rest, and the strings become empty rather than Nothing.
        mudtSYSTM(0) = New SYSTM With {.mstrNM = "", .mstrADDR1 = "", .mstrADDR2 = "", .mstrTEL = ""}
    End Sub

    ''' <summary>Reads the row of mudtSYSTM(0).mintKAISYA. False when there is none.</summary>
    Public Function fncシステム_get() As Boolean
        Dim dtb As New DataTable
        ' mcnnMate must be set before the call; the key is bound as a parameter from
        ' mudtSYSTM(0).mintKAISYA.
        Dim cmd As New OracleCommand("SELECT HAJIME, SIME, NM, ADDR1, ADDR2, TEL FROM M_SYSTM WHERE KAISYA = :KAISYA", mcnnMate)
        cmd.Parameters.AddWithValue("KAISYA", mudtSYSTM(0).mintKAISYA)
        Call New OracleDataAdapter(cmd).Fill(dtb)
        If dtb.Rows.Count = 0 Then
            ' With no row, mudtSYSTM(0) keeps what it held before the call.
            Return False
        End If
        With mudtSYSTM(0)
            ' Only the first row is read; each column is converted implicitly into its field.
            .mintHAJIME = dtb.Rows(0)("HAJIME")
            .mintSIME = dtb.Rows(0)("SIME")
            .mstrNM = dtb.Rows(0)("NM")
            .mstrADDR1 = dtb.Rows(0)("ADDR1")
            .mstrADDR2 = dtb.Rows(0)("ADDR2")
            .mstrTEL = dtb.Rows(0)("TEL")
        End With
        Return True
    End Function
End Class
