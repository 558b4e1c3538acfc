''' <summary>The department master M_BUMON and its send table S_BUMON.</summary>
Public Class clsBUMON

    ''' <summary>
    ''' One M_BUMON row; the fields follow the columns KAISYA, CD, NBRITU, NBSDATE, NBEDATE, TNMTNO
    ''' and PGMID.
    ''' </summary>
    Public Structure BUMON
        Dim mintKAISYA As Integer
        Dim mintCD As Integer
        Dim mdecNBRITU As Decimal
        Dim mintNBSDATE As Integer
        Dim mintNBEDATE As Integer
        Dim mintTNMTNO As Integer
        Dim mstrPGMID As String
    End Structure

    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.clsCommDB
    ''' <summary>
    ''' The caller sets this before any write and owns its commit or rollback.
    ''' </summary>
    Public mtrnOracle As OracleTransaction
    ''' <summary>
    ''' Used by both queries and by the S_BUMON insert, along with mintCd. The UPDATE keys on
    ''' mudtBUMON(0)'s own KAISYA and CD instead.
    ''' </summary>
    Public mintKaisya As Integer
    Public mintCd As Integer
    ''' <summary>Which columns fncBUMON_変更 sets: 20 値引率, 21 値引開始日付, 22 値引終了日付.</summary>
    Public mbln有効(50) As Boolean
    ''' <summary>
    ''' One slot; every method here works on element 0.
    ''' </summary>
    Public mudtBUMON(0) As BUMON

    Public Sub sub部門_Clear_All()
        ' Every number becomes 0, and PGMID becomes an empty string rather than Nothing.
        mudtBUMON(0) = New BUMON With {.mstrPGMID = ""}
    End Sub

    ''' <summary>The UPDATE of mudtBUMON(0)'s row, setting the columns whose mbln有効 flag is on.</summary>
    Public Function fncBUMON_変更() As OracleCommand
        ' TNMTNO and PGMID are always set. With flags 20 and 22 on, the statement gains ", NBRITU
        ' = :NBRITU, NBEDATE = :NBEDATE" before the WHERE.
        Dim strSQL As String = "UPDATE M_BUMON SET TNMTNO = :TNMTNO, PGMID = :PGMID"
        If mbln有効(20) Then strSQL &= ", NBRITU = :NBRITU"
        If mbln有効(21) Then strSQL &= ", NBSDATE = :NBSDATE"
        If mbln有効(22) Then strSQL &= ", NBEDATE = :NBEDATE"
        ' The command is only built here; the caller runs it through FncSQL_write_Exec_No.
        Dim cmd As New OracleCommand(strSQL & " WHERE KAISYA = :KAISYA AND CD = :CD", mcnnMate)
        With mudtBUMON(0)
            ' Parameters are added in the same order and under the same flags as their
            ' placeholders, so each :name in the text has a value.
            cmd.Parameters.AddWithValue("TNMTNO", .mintTNMTNO)
            cmd.Parameters.AddWithValue("PGMID", .mstrPGMID)
            If mbln有効(20) Then cmd.Parameters.AddWithValue("NBRITU", .mdecNBRITU)
            If mbln有効(21) Then cmd.Parameters.AddWithValue("NBSDATE", .mintNBSDATE)
            If mbln有効(22) Then cmd.Parameters.AddWithValue("NBEDATE", .mintNBEDATE)
            cmd.Parameters.AddWithValue("KAISYA", .mintKAISYA)
            cmd.Parameters.AddWithValue("CD", .mintCD)
        End With
        Return cmd
    End Function

    ''' <summary>Runs cmd within mtrnOracle without committing. False when it fails.</summary>
    Public Function FncSQL_write_Exec_No(ByVal cmd As OracleCommand) As Boolean
        Try
            ' Joins the caller's transaction, so nothing is kept until the caller commits.
            cmd.Transaction = mtrnOracle
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            ' Any failure is turned into False and the exception is dropped.
            Return False
        End Try
    End Function

    ''' <summary>Writes mintKaisya/mintCd's new values to S_BUMON; intMode 1 = change.</summary>
    Public Function Fnc送信部門ファイル処理(ByVal intMode As Integer) As Boolean
        ' The key comes from mintKaisya and mintCd; all the other values come from mudtBUMON(0),
        ' and SMODE takes intMode.
        Dim cmd As New OracleCommand("INSERT INTO S_BUMON (KAISYA, CD, SMODE, NBRITU, NBSDATE, NBEDATE, TNMTNO, PGMID) VALUES (:KAISYA, :CD, :SMODE, :NBRITU, :NBSDATE, :NBEDATE, :TNMTNO, :PGMID)", mcnnMate)
        With mudtBUMON(0)
            cmd.Parameters.AddWithValue("KAISYA", mintKaisya)
            cmd.Parameters.AddWithValue("CD", mintCd)
            cmd.Parameters.AddWithValue("SMODE", intMode)
            cmd.Parameters.AddWithValue("NBRITU", .mdecNBRITU)
            cmd.Parameters.AddWithValue("NBSDATE", .mintNBSDATE)
            cmd.Parameters.AddWithValue("NBEDATE", .mintNBEDATE)
            cmd.Parameters.AddWithValue("TNMTNO", .mintTNMTNO)
            cmd.Parameters.AddWithValue("PGMID", .mstrPGMID)
        End With
        Return FncSQL_write_Exec_No(cmd)
    End Function

    ''' <summary>
    ''' mintKaisya's departments in the 分類 and 部門 ranges, columns BUMON (code) and NM. The
    ''' 分類 master has no 大分類, so that range is not applied here.
    ''' </summary>
    Public Function FncBUMON_DataTable_Get_1(ByVal dtb As DataTable, ByVal int大分類From As Integer, ByVal int大分類To As Integer, ByVal int分類From As Integer, ByVal int分類To As Integer, ByVal int部門From As Integer, ByVal int部門To As Integer) As Boolean
        ' Aliasing CD as BUMON gives the column name Frm部門選択 reads. Rows come in code order, and
        ' the 大分類 arguments never reach the SQL.
        Dim cmd As New OracleCommand("SELECT CD AS BUMON, NM FROM M_BUMON WHERE KAISYA = :KAISYA AND BUNRI BETWEEN :BUNRIFROM AND :BUNRITO AND CD BETWEEN :CDFROM AND :CDTO ORDER BY CD", mcnnMate)
        cmd.Parameters.AddWithValue("KAISYA", mintKaisya)
        cmd.Parameters.AddWithValue("BUNRIFROM", int分類From)
        cmd.Parameters.AddWithValue("BUNRITO", int分類To)
        cmd.Parameters.AddWithValue("CDFROM", int部門From)
        cmd.Parameters.AddWithValue("CDTO", int部門To)
        Return FncFill(cmd, dtb)
    End Function

    ''' <summary>mintKaisya's departments whose 分類 lies in the range, with the 分類 name.</summary>
    Public Function FncBUMON_BUNRI_Get(ByVal dtb As DataTable, ByVal int分類From As Integer, ByVal int分類To As Integer) As Boolean
        ' The LEFT JOIN keeps departments with no matching M_BUNRI row, giving them BNM ' '. The
        ' query sets no row order.
        Dim cmd As New OracleCommand("SELECT B.BUNRI AS GRUP, COALESCE(R.NM, ' ') AS BNM, B.CD, B.NM, B.NBRITU, B.NBSDATE, B.NBEDATE FROM M_BUMON B LEFT JOIN M_BUNRI R ON R.KAISYA = B.KAISYA AND R.CD = B.BUNRI WHERE B.KAISYA = :KAISYA AND B.BUNRI BETWEEN :BUNRIFROM AND :BUNRITO", mcnnMate)
        cmd.Parameters.AddWithValue("KAISYA", mintKaisya)
        cmd.Parameters.AddWithValue("BUNRIFROM", int分類From)
        cmd.Parameters.AddWithValue("BUNRITO", int分類To)
        Return FncFill(cmd, dtb)
    End Function

    Private Function FncFill(ByVal cmd As OracleCommand, ByVal dtb As DataTable) As Boolean
        Try
            ' Fill adds the rows to the caller's table; any error returns False instead of
            ' throwing.
            Call New OracleDataAdapter(cmd).Fill(dtb)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
