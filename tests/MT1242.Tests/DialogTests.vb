''' <summary>
''' Each test starts from the shipped state. The picker's ticks for 12 and 20 appear as "12:青果
''' 20:洗剤". mblnERR_On follows the boxes: F5 with rate 100 sets it and shows M_MSG message 17.
''' Leaving the box with 99.99 clears it, and leaving the date box with 2026/02/30 sets it again. F3
''' opens the picker again and gives a fresh screen: no error flag, 分類 0 to 9999, today's date and
''' an empty department label. Key 13 sets staff 123, shown as 00123 and written to the settings
''' file. After the definition's "Dummy,0" is changed to "Dummy,1", the single check box in the
''' group boxes keeps its tick in gudtチェックボックス項目Data(2). It is clicked through its protected
''' OnClick, and F3 and F1 still work from it.
''' </summary>
Public Class DialogTests
    Public Sub New()
        Reset()
    End Sub

    <Fact>
    Public Sub ThePickerShowsTheTickedDepartments()
        Run(Pick(12, 20), Act(Sub() Assert.Equal("12:青果 20:洗剤", gFrmプリント範囲.lbl部門NmFrom.Text)), Key(1))
    End Sub

    <Fact>
    Public Sub TheErrorFlagFollowsTheBoxes()
        Run(Pick(),
            Act(Sub()
                    gFrmプリント範囲.txtレポートFrom.Focus()
                    gFrmプリント範囲.txtレポートFrom.Text = "100"
                End Sub),
            Key(5),
            Act(Sub()
                    Assert.True(gFrmプリント範囲.mblnERR_On)
                    Assert.Equal(Sql("SELECT MSG FROM M_MSG WHERE MSGNO = 17").Rows(0)(0), Status)
                    gFrmプリント範囲.txtレポートFrom.Text = "99.99"
                    gFrmプリント範囲.txt日付To.Focus()
                    Assert.False(gFrmプリント範囲.mblnERR_On)
                    gFrmプリント範囲.txt日付To.Text = "2026/02/30"
                    gFrmプリント範囲.txt分類From.Focus()
                    Assert.True(gFrmプリント範囲.mblnERR_On)
                End Sub),
            Key(1))
    End Sub

    <Fact>
    Public Sub F3BringsAFreshScreen()
        Run(Pick(12),
            Act(Sub()
                    gFrmプリント範囲.txt分類From.Focus()
                    gFrmプリント範囲.txt分類From.Text = ""
                    gFrmプリント範囲.txt日付From.Focus()
                    gFrmプリント範囲.txt日付From.Text = "2027/01/01"
                End Sub),
            Key(3),
            Pick(),
            Act(Sub()
                    With gFrmプリント範囲
                        Assert.False(.mblnERR_On)
                        Assert.Equal({"0", "9999", Format(Now, "yyyy/MM/dd"), ""}, { .txt分類From.Text, .txt分類To.Text, .txt日付From.Text, .lbl部門NmFrom.Text})
                    End With
                End Sub),
            Key(1))
    End Sub

    <Fact>
    Public Sub ShiftF1ChangesTheStaff()
        Run(Pick(),
            Key(13),
            OnForm(Of Form)(Sub(frm)
                                frm.Controls.OfType(Of TextBox).First.Text = "123"
                                frm.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                            End Sub, "System.Windows.Forms.Form"),
            Act(Sub() Assert.Equal("00123", gFrmプリント範囲.CntHP.mcntHP_NAME(8))),
            Key(1))
        Assert.Contains("<Xml担当者>00123</Xml担当者>", File.ReadAllText(IniFile, Shift_JIS))
    End Sub
    <Fact>
    Public Sub ACheckBoxKeepsItsStateAndTheKeysWorkFromIt()
        Run(Pick(), Key(1))
        File.WriteAllText(DefFile, File.ReadAllText(DefFile, Shift_JIS).Replace("Dummy,0,０を印字する", "Dummy,1,０を印字する"), Shift_JIS)
        Run(Pick(),
            Act(Sub()
                    Dim chk As CheckBox = gFrmプリント範囲.Controls.OfType(Of GroupBox).SelectMany(Function(g) g.Controls.OfType(Of CheckBox)).Single
                    chk.Focus()
                    GetType(CheckBox).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(chk, {EventArgs.Empty})
                    Assert.True(gudtチェックボックス項目Data(2).mblnchkNm1_Chk)
                End Sub),
            Key(3),
            Key(1))
    End Sub
End Class
