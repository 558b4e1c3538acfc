''' <summary>
''' Each test starts from the shipped state and without today's log file. Input fills the dates
''' 2026/12/15 to 2026/12/31 and the rate, and, if given, the 部門 range. Changed lists each
''' department with a nonzero NBRITU as cd:rate:start-end. F12 with 12 and 20 picked sets both, adds
''' an S_BUMON row with SMODE 1 for each and writes two log lines. A check constraint that refuses
''' rate 7 makes the first F12 fail; it is rolled back, and the next F12 with 5 leaves only two
''' S_BUMON rows. With the definition's 部門 entry changed to 0001, the range 10–20 changes 10, 11, 12
''' and 20. The range 40–50 changes nothing and shows "対象部門が設定されていません。", as does F12 with nothing
''' picked.
''' </summary>
Public Class ExecuteTests
    Private ReadOnly LogFile As String = Application.StartupPath & "/LOG/" & Format(Now, "yyyyMMdd") & ".log"

    Public Sub New()
        Reset()
        File.Delete(LogFile)
    End Sub

    Private Function Input(ByVal strRitu As String, ParamArray strBox() As String) As Func(Of Boolean)
        Return Act(Sub()
                       With gFrmプリント範囲
                           .txt日付From.Text = "2026/12/15"
                           .txt日付To.Text = "2026/12/31"
                           .txtレポートFrom.Text = strRitu
                           If strBox.Length > 0 Then
                               .txt部門From.Text = strBox(0)
                               .txt部門To.Text = strBox(1)
                           End If
                       End With
                   End Sub)
    End Function

    Private Function Changed() As String
        Return String.Join(",", From r In Sql("SELECT CD, NBRITU, NBSDATE, NBEDATE FROM M_BUMON WHERE NBRITU <> 0 ORDER BY CD").Rows Select r(0) & ":" & r(1) & ":" & r(2) & "-" & r(3))
    End Function

    <Fact>
    Public Sub F12ChangesThePickedDepartments()
        Run(Pick(12, 20), Input("5.00"), Key(12), Act(Sub() Assert.Equal("設定変更終了しました。", Status)), Key(1))
        Assert.Equal("12:5.00:20261215-20261231,20:5.00:20261215-20261231", Changed)
        Assert.Equal("12:1,20:1", String.Join(",", From r In Sql("SELECT CD, SMODE FROM S_BUMON ORDER BY CD").Rows Select r(0) & ":" & r(1)))
        Dim strLog() As String = File.ReadAllLines(LogFile, Shift_JIS)
        Assert.Equal(2, strLog.Length)
        Assert.Contains("MT1242,部門 :12,開始日付 :2026/12/15,終了日付 :2026/12/31,値引率 :5.00,を部門マスターに値引率変更登録しました。,担当者:1", strLog(0))
    End Sub

    <Fact>
    Public Sub AFailedF12IsRolledBackAndTheNextF12Works()
        Sql("ALTER TABLE S_BUMON ADD CONSTRAINT NOT7 CHECK (NBRITU <> 7)")
        Try
            Run(Pick(12, 20), Input("7"), Key(12), Input("5"), Key(12), Key(1))
        Finally
            Sql("ALTER TABLE S_BUMON DROP CONSTRAINT NOT7")
        End Try
        Assert.Equal("12:5.00:20261215-20261231,20:5.00:20261215-20261231", Changed)
        Assert.Equal(2, Sql("SELECT * FROM S_BUMON").Rows.Count)
    End Sub

    <Fact>
    Public Sub InRangeModeF12ChangesTheRangeAndAnEmptyRangeNothing()
        Run(Pick(), Key(1))
        File.WriteAllText(DefFile, File.ReadAllText(DefFile, Shift_JIS).Replace("部門*:      　 ,0010,", "部門*:      　 ,0001,"), Shift_JIS)
        Run(NewScreen(), Input("5", "10", "20"), Key(12),
            Input("7", "40", "50"), Key(12), Act(Sub() Assert.Equal("対象部門が設定されていません。", Status)), Key(1))
        Assert.Equal("10:5.00:20261215-20261231,11:5.00:20261215-20261231,12:5.00:20261215-20261231,20:5.00:20261215-20261231", Changed)
    End Sub

    <Fact>
    Public Sub WithNoDepartmentPickedF12ChangesNothing()
        Run(Pick(), Input("5"), Key(12), Act(Sub() Assert.Equal("対象部門が設定されていません。", Status)), Key(1))
        Assert.Equal("", Changed)
    End Sub
End Class
