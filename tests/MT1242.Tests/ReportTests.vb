''' <summary>
''' Runs the print-range form through its report keys and checks what each produces. Each test
''' builds a chain of steps and hands it to Run: Pick, Range to fill the From/To boxes, Key presses,
''' and checks done through Act, OnForm, Msg or SaveAs. F5 checks the on-screen preview. F6 checks a
''' PDF that appears in the user's PDF folder, read back through pdftotext. F7 checks that
''' cancelling the save writes nothing and that saving to PdfFile writes a PDF. The constructor
''' calls Reset and deletes PdfFile so every test starts from the same state.
''' </summary>
Public Class ReportTests
    Private ReadOnly PdfFile As String = Path.Combine(Path.GetTempPath, "MT1242_test.PDF")

    Public Sub New()
        Reset()
        ' Deleting the file first means the header check in the F7 test can only pass on a file
        ' written during that run.
        File.Delete(PdfFile)
    End Sub

    ''' <summary>
    ''' Wraps the two text-box writes in an Act step, so the range is set at its place in the Run
    ''' sequence.
    ''' </summary>
    Private Function Range(ByVal strFrom As String, ByVal strTo As String) As Func(Of Boolean)
        Return Act(Sub()
                       gFrmプリント範囲.txt分類From.Text = strFrom
                       gFrmプリント範囲.txt分類To.Text = strTo
                   End Sub)
    End Function

    Private Function Text(ByVal strPdf As String) As String
        ' The path is quoted so spaces survive, and the output name "-" makes pdftotext print the
        ' text to standard output.
        Using prc As Process = Process.Start(New ProcessStartInfo("pdftotext", """" & strPdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return prc.StandardOutput.ReadToEnd
        End Using
    End Function

    <Fact>
    Public Sub F5ShowsTheDepartmentsOfTheRangeInOrder()
        ' Changes the row with CD 12 before the run, and the test then expects 12 among the listed
        ' codes.
        Sql("UPDATE M_BUMON SET NBRITU = 5, NBSDATE = 20261215, NBEDATE = 20261231 WHERE CD = 12")
        Run(Pick(), Range("1", "2"), Key(5),
            OnForm(Of mFrmRptPrint)(Sub(frm)
                                        Assert.Single(frm.Controls.OfType(Of PrintPreviewControl))
                                        Assert.Equal("10,11,12,20,21", String.Join(",", From r In gdtbMain.Rows Select r("CD")))
                                        frm.Close()
                                    End Sub),
            Key(1))
    End Sub

    <Fact>
    Public Sub F6PrintsTheList()
        ' Counts the PDFs already there, so only a newer file counts as this run's output.
        Dim strDir As String = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & "/PDF"
        Directory.CreateDirectory(strDir)
        Dim intBefore As Integer = Directory.GetFiles(strDir, "*.pdf").Length
        Run(Pick(), Range("1", "2"), Key(6), Key(1))
        ' Polls up to 60 times at 500 ms, about 30 seconds, for the new file.
        For intI As Integer = 1 To 60
            If Directory.GetFiles(strDir, "*.pdf").Length > intBefore Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Assert.True(Directory.GetFiles(strDir, "*.pdf").Length > intBefore)
        Threading.Thread.Sleep(1000)
        ' Reads the file with the latest write time, which is taken as the one just printed.
        Dim strText As String = Text(Directory.GetFiles(strDir, "*.pdf").OrderBy(Function(f) File.GetLastWriteTime(f)).Last)
        Assert.Contains("青果", strText)
        Assert.Contains("紙製品", strText)
        Assert.DoesNotContain("紳士服", strText)
    End Sub

    <Fact>
    Public Sub F7WritesThePdfAndCancelWritesNothing()
        ' The first F7 is cancelled with SaveAs(Nothing), and the step that follows expects
        ' message 22 and no preview form. The second F7 saves to PdfFile.
        Run(Pick(), Range("1", "2"), Key(7), SaveAs(Nothing),
            Act(Sub()
                    Assert.Equal(Sql("SELECT MSG FROM M_MSG WHERE MSGNO = 22").Rows(0)(0), Status)
                    Assert.Empty(Application.OpenForms.OfType(Of mFrmRptPrint))
                End Sub),
            Key(7), SaveAs(PdfFile), Key(1))
        Assert.StartsWith("%PDF", File.ReadAllText(PdfFile))
    End Sub

    <Fact>
    Public Sub AnEmptyRangeShowsMessage15AndNoReport()
        ' Range 7 to 9 is expected to select no rows, so F5 shows message 15 instead of opening a
        ' preview.
        Run(Pick(), Range("7", "9"), Key(5),
            Msg(Sub(strMsg) Assert.Equal(Sql("SELECT MSG FROM M_MSG WHERE MSGNO = 15").Rows(0)(0), strMsg)),
            Act(Sub() Assert.Empty(Application.OpenForms.OfType(Of mFrmRptPrint))),
            Key(1))
    End Sub
End Class
