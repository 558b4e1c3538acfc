''' <summary>
''' Checks startup. A first start writes the definition file and builds the form header from the
''' settings file, and F1 writes the staff number back. A second start uses an edited definition
''' file. A malformed definition ends with message 90. With the settings file missing, or with a
''' database that cannot be reached, AssertStopsWithMessage starts the real MT1242.exe under mono
''' and uses xdotool to find and dismiss an OK message window. The constructor calls Reset so each
''' test begins from the same files.
''' </summary>
Public Class StartTests
    Public Sub New()
        Reset()
    End Sub

    <Fact>
    Public Sub FirstStartWritesTheDefinitionSecondReadsItAndF1SavesTheStaff()
        ' Changes the staff value from 00001 to 7 in the Shift_JIS settings file. The header then
        ' shows it as 00007, and after F1 the file holds 00007.
        File.WriteAllText(IniFile, File.ReadAllText(IniFile, Shift_JIS).Replace(">00001<", ">7<"), Shift_JIS)
        Run(Pick(),
            Act(Sub()
                    Assert.True(File.Exists(DefFile))
                    With gFrmプリント範囲
                        Assert.Equal("MT1242部門値引率一括変更", .Text)
                        ' Checks header name slots 0 and 3 to 8 in order.
                        Assert.Equal({"部門値引率一括変更", "店舗番号:", "1", "端末番号:", "1", "担当者:", "00007"}, { .CntHP.mcntHP_NAME(0), .CntHP.mcntHP_NAME(3), .CntHP.mcntHP_NAME(4), .CntHP.mcntHP_NAME(5), .CntHP.mcntHP_NAME(6), .CntHP.mcntHP_NAME(7), .CntHP.mcntHP_NAME(8)})
                        Assert.Equal("F1" & vbNewLine & "終了", .CntFP.btnF(1).Text)
                        Assert.Equal("F12" & vbNewLine & "実行", .CntFP.btnF(12).Text)
                    End With
                End Sub),
            Key(1))
        Assert.Contains("<Xml担当者>00007</Xml担当者>", File.ReadAllText(IniFile, Shift_JIS))

        ' Edits the title field in the definition file, so the second start shows the new title
        ' only if it reads the file rather than rewriting it.
        File.WriteAllText(DefFile, File.ReadAllText(DefFile, Shift_JIS).Replace(",部門値引率一括変更 ", ",部門値引率変更試験 "), Shift_JIS)
        Run(Pick(), Act(Sub() Assert.Equal("MT1242部門値引率変更試験", gFrmプリント範囲.Text)), Key(1))
    End Sub

    <Fact>
    Public Sub AMalformedDefinitionShowsMessage90AndCloses()
        File.WriteAllText(DefFile, "<?xml version=""1.0"" encoding=""shift_jis""?><XmlData><Xmlタイトル>Dummy</Xmlタイトル></XmlData>", Shift_JIS)
        ' The run has only a Msg step, because the form is expected to close after the message.
        Run(Msg(Sub(strMsg) Assert.Equal(Sql("SELECT MSG FROM M_MSG WHERE MSGNO = 90").Rows(0)(0), strMsg)))
    End Sub

    ''' <summary>The program started as a user does, with a message box expected before it ends.</summary>
    Private Sub AssertStopsWithMessage()
        ' Starts the built program through mono so the check covers a real process and its real
        ' windows.
        Using prc As Process = Process.Start(New ProcessStartInfo("mono", "MT1242.exe") With {.WorkingDirectory = Application.StartupPath, .UseShellExecute = False})
            Dim strWin As String = ""
            For intI As Integer = 1 To 100
                ' Joins the names of all visible windows, each prefixed with "|". For example,
                ' windows named "A" and "OK" give "|A|OK", so "|OK" finds a name that starts with
                ' OK. The loop tries up to 100 times at 300 ms.
                strWin = Xdotool("search --onlyvisible --name .").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(w) Xdotool("getwindowname " & w).Trim).Aggregate("", Function(a, b) a & "|" & b)
                If strWin.Contains("|OK") Then Exit For
                Threading.Thread.Sleep(300)
            Next
            Assert.Contains("|OK", strWin)
            ' The main form's title must be absent, showing the program stopped before opening the
            ' form.
            Assert.DoesNotContain("部門値引率一括変更", strWin)
            Xdotool("key Return")
            ' Pressing Return dismisses the message, and the process must then exit within 20
            ' seconds.
            Assert.True(prc.WaitForExit(20000))
        End Using
    End Sub

    Private Function Xdotool(ByVal strArgs As String) As String
        Using prc As Process = Process.Start(New ProcessStartInfo("xdotool", strArgs) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return prc.StandardOutput.ReadToEnd
        End Using
    End Function

    <Fact>
    Public Sub WithoutSettingsOrDatabaseTheProgramStops()
        File.Delete(IniFile)
        AssertStopsWithMessage()
        Reset()
        ' Reset restores the settings file that this line reads. Port 1 is added to the connection
        ' string so the database is not reached there.
        File.WriteAllText(IniFile, File.ReadAllText(IniFile, Shift_JIS).Replace("Host=localhost", "Host=localhost;Port=1"), Shift_JIS)
        AssertStopsWithMessage()
    End Sub
End Class
