''' <summary>The department picker: the company's departments, each with a tick.</summary>
Public Class Frm部門選択
    Inherits Form

    Public Structure BUMON_SET
        Dim blnBSEL As Boolean
        Dim intCd As Integer
        Dim strNm As String
    End Structure

    ''' <summary>
    ''' How many entries of mudtBUMON_SET are real; the array holds one more.
    ''' </summary>
    Public mintBumon_Max As Integer
    Public mudtBUMON_SET() As BUMON_SET = {}
    Friend lst部門 As New CheckedListBox With {.Location = New Point(8, 8), .Size = New Size(300, 300), .CheckOnClick = True}
    ''' <summary>
    ''' The DialogResult set on each button closes the dialog with that result.
    ''' </summary>
    Friend btnOK As New Button With {.Text = "ＯＫ", .Location = New Point(148, 316), .DialogResult = DialogResult.OK}
    Private btnCancel As New Button With {.Text = "取消", .Location = New Point(232, 316), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "部門選択"
        ClientSize = New Size(316, 348)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        Controls.AddRange({lst部門, btnOK, btnCancel})
        AcceptButton = btnOK
        CancelButton = btnCancel
    End Sub

    ''' <summary>
    ''' Lists dtb's departments (BUMON, NM), ticking those ticked before. On OK, mudtBUMON_SET
    ''' holds every listed department with its tick and True is returned.
    ''' </summary>
    Public Function fnc部門選択(ByVal dtb As DataTable) As Boolean
        ' Earlier ticks are taken before the list is rebuilt. They are matched by code, so a
        ' department keeps its tick even if the rows come back in another order.
        Dim udtBefore() As BUMON_SET = mudtBUMON_SET.Take(mintBumon_Max).ToArray
        lst部門.Items.Clear()
        For Each dtr As DataRow In dtb.Rows
            ' Each item is the 4-digit code and name, added already ticked or not.
            lst部門.Items.Add(Format(CInt(dtr("BUMON")), "0000") & " " & dtr("NM"), udtBefore.Any(Function(u) u.blnBSEL AndAlso u.intCd = CInt(dtr("BUMON"))))
        Next
        If ShowDialog() <> DialogResult.OK Then
            Return False
        End If
        ' Only OK replaces the selection; Cancel leaves the earlier one intact.
        mintBumon_Max = dtb.Rows.Count
        ' ReDim(n) makes n+1 entries, so the last one stays empty and is always outside
        ' mintBumon_Max.
        ReDim mudtBUMON_SET(mintBumon_Max)
        For intI As Integer = 0 To mintBumon_Max - 1
            mudtBUMON_SET(intI).intCd = dtb.Rows(intI)("BUMON")
            mudtBUMON_SET(intI).strNm = CStr(dtb.Rows(intI)("NM")).Trim
            ' List index i matches row i because the items were added in row order.
            mudtBUMON_SET(intI).blnBSEL = lst部門.GetItemChecked(intI)
        Next
        Return True
    End Function
End Class
