''' <summary>
''' Each test starts from the shipped settings, no definition file and a cleared department master,
''' then drives the screen through Harness steps. The F8 test narrows 分類 to 1–2 and saves the CSV,
''' checking the status text against M_MSG message 27. It then presses F8 again and finds the dialog
''' opening in the same folder. Cancelling it gives message 21. The saved file holds the title, a
''' blank line, the header and five rows, with department 12's rate and dates. It is the folder's
''' only file, and the folder is written to the settings file. Settings edits two rows of the key 17
''' form and then saves or closes; closing leaves the definition file byte for byte as it was, and
''' saving changes the next start's status text and shows txt部門To.
''' </summary>
Public Class CsvAndSettingsTests
    Public Sub New()
        Reset()
    End Sub

    <Fact>
    Public Sub F8WritesTheCsvRemembersTheFolderAndCancelWritesNothing()
        Dim strDir As String = Path.Combine(Path.GetTempPath, "MT1242csv")
        Dim strFile As String = Path.Combine(strDir, "a.CSV")
        If Directory.Exists(strDir) Then Directory.Delete(strDir, True)
        Directory.CreateDirectory(strDir)
        Sql("UPDATE M_BUMON SET NBRITU = 5, NBSDATE = 20261215, NBEDATE = 20261231 WHERE CD = 12")
        Run(Pick(),
            Act(Sub()
                    gFrmプリント範囲.txt分類From.Text = "1"
                    gFrmプリント範囲.txt分類To.Text = "2"
                End Sub),
            Key(8), SaveAs(strFile),
            Act(Sub() Assert.Equal(Sql("SELECT MSG FROM M_MSG WHERE MSGNO = 27").Rows(0)(0), Status)),
            Key(8),
            OnForm(Of Form)(Sub(frm) Assert.Equal(strDir, gobjCommDB.mstrCSV_Write_Path), "DialogForm"),
            SaveAs(Nothing),
            Act(Sub() Assert.Equal(Sql("SELECT MSG FROM M_MSG WHERE MSGNO = 21").Rows(0)(0), Status)),
            Key(1))
        Assert.Equal({"部門値引率一括変更(MT1242)", "", "分類,分類名称,部門,部門名称,値引率,開始日付,終了日付,",
                      "1,食品,10,鮮魚,0.00,00000000,00000000,", "1,食品,11,精肉,0.00,00000000,00000000,", "1,食品,12,青果,5.00,20261215,20261231,",
                      "2,日用品,20,洗剤,0.00,00000000,00000000,", "2,日用品,21,紙製品,0.00,00000000,00000000,"}, File.ReadAllLines(strFile, Shift_JIS))
        Assert.Single(Directory.GetFiles(strDir))
        Assert.Contains("<XmlCSV_WRITE_PATHLast>" & strDir & "</XmlCSV_WRITE_PATHLast>", File.ReadAllText(IniFile, Shift_JIS))
    End Sub

    Private Function Settings(ByVal blnSave As Boolean) As Func(Of Boolean)
        Return OnForm(Of FrmMT1242_設定)(
            Sub(frm)
                For Each row As DataGridViewRow In frm.grd定義.Rows
                    If row.Cells(0).Value = "Xmlレポート" Then row.Cells(1).Value = Replace(row.Cells(1).Value, "値引率を設定してください。", "値引率を入れてください。")
                    If row.Cells(0).Value = "Xml部門" Then row.Cells(1).Value = Replace(row.Cells(1).Value, ",0010,", ",0001,")
                Next
                If blnSave Then frm.btn保存.PerformClick() Else frm.Close()
            End Sub)
    End Function

    <Fact>
    Public Sub ShiftF5ChangesTheDefinitionForTheNextStart()
        Run(Pick(), Key(1))
        Dim bytDef() As Byte = File.ReadAllBytes(DefFile)
        Run(Pick(), Key(17), Settings(False), Act(Sub() Assert.Equal(bytDef, File.ReadAllBytes(DefFile))), Key(17), Settings(True), Key(1))
        Run(NewScreen(),
            Act(Sub()
                    gFrmプリント範囲.txtレポートFrom.Focus()
                    Assert.StartsWith("値引率を入れてください。", Status)
                    Assert.True(gFrmプリント範囲.txt部門To.Visible)
                End Sub),
            Key(1))
    End Sub
End Class
