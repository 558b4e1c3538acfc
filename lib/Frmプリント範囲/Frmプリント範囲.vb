''' <summary>
''' The shared range dialog: a screen laid out from the definition lines that the calling program
''' hands it in gudt項目Data and the box arrays, with CntHP for the header and CntFP for the keys.
''' The caller does its jobs in handlers of the events below, each carrying a box's or a key's number.
''' </summary>
Public Class Frmプリント範囲
    Inherits Form

    Public Event Frmプリント範囲_ShownGo()
    Public Event Frmプリント範囲_Disp_New_Go()
    Public Event Frmプリント範囲_Out(ByVal e As Integer)
    Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)
    Public Event Frmプリント範囲_Lost(ByVal e As Integer)
    Public Event Frmプリント範囲_Got(ByVal e As Integer)
    Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk2chg(ByVal e As Integer)

    Public mcnnMate As OracleConnection
    Public gobjCommDB As clsCommDB.clsCommDB
    Public mstr画面定義_File As String
    Public gudtCommandData() As udtCommandData
    Public gudtチェックボックス項目Data() As udtボックス項目Data
    Public gudtラジオボックス項目Data() As udtボックス項目Data
    Public gudt項目Data() As udt項目Data
    ''' <summary>
    ''' Indexed like the CntFP keys, 1–24 with 0 unused. subKey_Out ignores a key whose entry is
    ''' False, and subFkey_Function copies the entries to the buttons' Enabled.
    ''' </summary>
    Public Fkey(24) As Boolean
    ''' <summary>
    ''' Set True on F3 after Out is raised; nothing here clears it again.
    ''' </summary>
    Public mblnChk_Cancel As Boolean
    ''' <summary>
    ''' Set and cleared by sub項目Check on leaving a box or pressing a key, and reset by subDisp_New.
    ''' </summary>
    Public mblnERR_On As Boolean
    Public gblnSNAME_Home_get As Boolean
    Public glngIni担当者 As Long
    ''' <summary>
    ''' One picker for the form's lifetime, so its ticks carry from one pick to the next until
    ''' subDisp_New zeroes mintBumon_Max.
    ''' </summary>
    Public gFrm部門選択 As New Frm部門選択

    Public WithEvents CntHP As New CntHP
    Public WithEvents CntFP As New CntFP
    Public txt店舗From As New NnsTextBox.NnsTextBox
    Public txt日付From As New TextBox
    Public txt日付To As New TextBox
    Public txt部門From As New NnsTextBox.NnsTextBox
    Public txt部門To As New NnsTextBox.NnsTextBox
    Public txt分類From As New NnsTextBox.NnsTextBox
    Public txt分類To As New NnsTextBox.NnsTextBox
    Public txtレポートFrom As New NnsTextBox.NnsTextBox
    Public lbl部門NmFrom As New Label With {.Size = New Size(560, 40)}

    ' The laid-out items: their gudt項目Data lines and boxes. A From box's number is 100 plus its
    ' place here, its To box's 200 plus it, so txt部門From is 102.
    Private mint項目() As Integer = {1, 3, 6, 5, 14}
    ''' <summary>
    ''' These initializers run after the text box fields above them are created, so the arrays hold
    ''' the real boxes. They run in step with mint項目 by place.
    ''' </summary>
    Private mtxtFrom() As TextBox = {txt店舗From, txt日付From, txt部門From, txt分類From, txtレポートFrom}
    ''' <summary>
    ''' Nothing marks an item with no To box. fnc項目Err treats Nothing as no error, so the two arrays
    ''' can be scanned together.
    ''' </summary>
    Private mtxtTo() As TextBox = {Nothing, txt日付To, txt部門To, txt分類To, Nothing}

    Public Sub New()
        ClientSize = New Size(1010, 720)
        FormBorderStyle = FormBorderStyle.FixedSingle
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        KeyPreview = True
        Controls.AddRange({CntHP, CntFP})
    End Sub

    Private Sub Frmプリント範囲_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Val turns a non-numeric staff setting into 0.
        glngIni担当者 = Val(gobjCommDB.Xml初期設定.Xml担当者)
        For intI As Integer = 0 To mint項目.Length - 1
            Dim udt As udt項目Data = gudt項目Data(mint項目(intI))
            Controls.Add(New Label With {.Text = udt.mstrName.Trim, .AutoSize = True, .Location = New Point(udt.mintPosX, udt.mintPosY), .Visible = udt.mintFlag <> 0})
            sub項目Box(mtxtFrom(intI), 100 + intI, udt.mintPosX + 130, udt.mintFlag <> 0)
            If mtxtTo(intI) IsNot Nothing Then
                Controls.Add(New Label With {.Text = "～", .AutoSize = True, .Location = New Point(udt.mintPosX + 245, udt.mintPosY), .Visible = udt.mintToTxtFlag = 1})
                sub項目Box(mtxtTo(intI), 200 + intI, udt.mintPosX + 270, udt.mintToTxtFlag = 1)
            End If
        Next
        With gudt項目Data(6)
            ' On the 部門 line, flag 10 or 11 stops typing in txt部門From. Sub部門自由選択 then fills
            ' lbl部門NmFrom instead, and the label is shown only in that case.
            txt部門From.ReadOnly = .mintFlag = 10 OrElse .mintFlag = 11
            lbl部門NmFrom.Location = New Point(.mintPosX + 245, .mintPosY)
            lbl部門NmFrom.Visible = txt部門From.ReadOnly
            Controls.Add(lbl部門NmFrom)
        End With
        ' Entry 0 of each box array is skipped, so groups are numbered from 1, matching the event
        ' numbering in subボックス作成.
        For intI As Integer = 1 To gudtチェックボックス項目Data.Length - 1
            subボックス作成(gudtチェックボックス項目Data, intI, False)
        Next
        For intI As Integer = 1 To gudtラジオボックス項目Data.Length - 1
            subボックス作成(gudtラジオボックス項目Data, intI, True)
        Next
    End Sub

    Private Sub sub項目Box(ByVal txt As TextBox, ByVal intNo As Integer, ByVal intX As Integer, ByVal blnVisible As Boolean)
        With gudt項目Data(mint項目(intNo Mod 100))
            txt.Tag = intNo
            txt.Location = New Point(intX, .mintPosY - 3)
            txt.Width = 105
            txt.MaxLength = .mintNnsMaxByte
            ' From gets mintIndex*2+1 and To mintIndex*2+2. With mintIndex 3 that is 7 then 8, and
            ' the next item's From at index 4 is 9.
            txt.TabIndex = .mintIndex * 2 + intNo \ 100
            txt.TabStop = .mintTabStop = 1
            txt.Visible = blnVisible
            If TypeOf txt Is NnsTextBox.NnsTextBox Then
                ' Numeric boxes take their initial From and To as the allowed range, so NnsValid
                ' refuses anything outside it. The date boxes are plain TextBoxes and skip this.
                CType(txt, NnsTextBox.NnsTextBox).NnsMinValue = .mlngInitFrom
                CType(txt, NnsTextBox.NnsTextBox).NnsMaxValue = .mlngInitTo
            End If
        End With
        AddHandler txt.Enter, AddressOf txt_Enter
        AddHandler txt.Leave, AddressOf txt_Leave
        ' Also raised when subDisp_New fills the boxes, not only on typing.
        AddHandler txt.TextChanged, Sub(sender As Object, e As EventArgs) RaiseEvent Frmプリント範囲_Txtchg(sender.Tag)
        AddHandler txt.KeyDown, AddressOf txt_KeyDown
        Controls.Add(txt)
    End Sub

    ''' <summary>The group intG of udt, when its Flag is 1, with its boxes whose flags are on.</summary>
    Private Sub subボックス作成(ByVal udt() As udtボックス項目Data, ByVal intG As Integer, ByVal blnRadio As Boolean)
        ' Groups whose flag is not 1 get no GroupBox at all.
        If udt(intG).mintFlag <> 1 Then
            Exit Sub
        End If
        Dim gbx As New GroupBox With {.Text = udt(intG).mstrGbxNm.Trim,
            .Location = New Point(udt(intG).mintLocationX, udt(intG).mintLocationY),
            .Size = New Size(udt(intG).mintSizeWidth, udt(intG).mintSizeHeight)}
        For intI As Integer = 1 To 8
            ' A copy made inside the loop body, so each Click handler keeps its own box number.
            Dim intBox As Integer = intI
            If fncボックス(udt(intG), "mblnchkNm", intBox, "Flag") Then
                ' Typed as Object so the same late-bound lines set Text and Checked on either a
                ' RadioButton or a CheckBox.
                Dim btn As Object = If(blnRadio, New RadioButton, New CheckBox)
                btn.Text = fncボックス(udt(intG), "mstrchkNm", intBox, "")
                btn.AutoSize = True
                ' Fields are read by built name, for example box 3 gives mintchkNm3_X and
                ' mintchkNm3_Y.
                btn.Location = New Point(fncボックス(udt(intG), "mintchkNm", intBox, "_X"), fncボックス(udt(intG), "mintchkNm", intBox, "_Y"))
                btn.Checked = fncボックス(udt(intG), "mblnchkNm", intBox, "_Chk")
                AddHandler CType(btn, Control).Click,
                    Sub()
                        ' Keeps the ticked state of every box of the group in its _Chk field.
                        For Each ctl As Object In gbx.Controls
                            ' The structure is boxed first because SetValue on an unboxed copy
                            ' would change only a temporary value. Assigning the box back stores
                            ' the change in the array. Each box's Tag names its _Chk field, and
                            ' every box in the group is written, so radio siblings that became
                            ' unticked are recorded too.
                            Dim obj As ValueType = udt(intG)
                            obj.GetType.GetField("mblnchkNm" & ctl.Tag & "_Chk").SetValue(obj, ctl.Checked)
                            udt(intG) = obj
                        Next
                        ' Picks the event by kind and group: radio group 2 gives 12 and Rbn2Chg,
                        ' check group 1 gives 21 and Chk1Chg. Other groups raise nothing, though
                        ' their ticks are still stored.
                        Select Case If(blnRadio, 10, 20) + intG
                            Case 11 : RaiseEvent Frmプリント範囲_Rbn1Chg(intBox)
                            Case 12 : RaiseEvent Frmプリント範囲_Rbn2Chg(intBox)
                            Case 13 : RaiseEvent Frmプリント範囲_Rbn3Chg(intBox)
                            Case 21 : RaiseEvent Frmプリント範囲_Chk1Chg(intBox)
                            Case 22 : RaiseEvent Frmプリント範囲_Chk2chg(intBox)
                        End Select
                    End Sub
                btn.Tag = intBox
                gbx.Controls.Add(btn)
            End If
        Next
        Controls.Add(gbx)
    End Sub

    Private Function fncボックス(ByVal udt As udtボックス項目Data, ByVal strField As String, ByVal intBox As Integer, ByVal strSuffix As String) As Object
        ' Returns the field boxed as Object. Each name built from intBox 1–8 matches a field of
        ' udtボックス項目Data.
        Return GetType(udtボックス項目Data).GetField(strField & intBox & strSuffix).GetValue(udt)
    End Function

    Private Sub Frmプリント範囲_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' The caller's ShownGo handler runs before the boxes are filled, and Disp_New_Go runs
        ' after.
        RaiseEvent Frmプリント範囲_ShownGo()
        subDisp_New()
    End Sub

    ''' <summary>A new screen: every box from its InitFrom/InitTo, no department picked, no error.</summary>
    Private Sub subDisp_New()
        For intI As Integer = 0 To mint項目.Length - 1
            ' The Long initial values become the box text through implicit conversion.
            mtxtFrom(intI).Text = gudt項目Data(mint項目(intI)).mlngInitFrom
            If mtxtTo(intI) IsNot Nothing Then
                mtxtTo(intI).Text = gudt項目Data(mint項目(intI)).mlngInitTo
            End If
        Next
        ' With a zero count, the picker's next fnc部門選択 brings over no earlier ticks.
        gFrm部門選択.mintBumon_Max = 0
        lbl部門NmFrom.Text = ""
        mblnERR_On = False
        RaiseEvent Frmプリント範囲_Disp_New_Go()
    End Sub

    Public Sub subFkey_Function()
        ' Must be called after Fkey changes, because the buttons do not follow Fkey by themselves.
        For intI As Integer = 1 To 24
            CntFP.btnF(intI).Enabled = Fkey(intI)
        Next
    End Sub

    Private Sub txt_Enter(sender As Object, e As EventArgs)
        ' The item's guide goes to the status line each time a box is entered.
        CntFP.mcntFPstrMsg = gudt項目Data(mint項目(sender.Tag Mod 100)).mstrMemo1.Trim
        CntFP.cntsubFP_Disp(5)
        RaiseEvent Frmプリント範囲_Got(sender.Tag)
    End Sub

    Private Sub txt_Leave(sender As Object, e As EventArgs)
        ' The check runs before Lost, so the caller's handler sees mblnERR_On already updated.
        sub項目Check(sender)
        RaiseEvent Frmプリント範囲_Lost(sender.Tag)
    End Sub

    Private Sub txt_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            RaiseEvent Frmプリント範囲_TxtIn(sender.Tag)
            ' Enter raises TxtIn, then moves focus to the next tab stop, wrapping at the end. That
            ' move fires Leave and so the check.
            SelectNextControl(sender, True, True, False, True)
        End If
    End Sub

    ''' <summary>
    ''' Sets mblnERR_On, with the item's guide as the message, when txt is refused; clears it when
    ''' every shown box is valid.
    ''' </summary>
    Private Sub sub項目Check(ByVal txt As TextBox)
        If fnc項目Err(txt) Then
            mblnERR_On = True
            CntFP.mcntFPstrMsg = gudt項目Data(mint項目(txt.Tag Mod 100)).mstrMemo1.Trim
            CntFP.cntsubFP_Disp(5)
        ElseIf Not mtxtFrom.Concat(mtxtTo).Any(AddressOf fnc項目Err) Then
            mblnERR_On = False
        End If
    End Sub

    Private Function fnc項目Err(ByVal txt As TextBox) As Boolean
        ' Hidden or absent boxes never count as errors.
        If txt Is Nothing OrElse Not txt.Visible Then
            Return False
        ElseIf TypeOf txt Is NnsTextBox.NnsTextBox Then
            Return Not CType(txt, NnsTextBox.NnsTextBox).NnsValid()
        End If
        ' The date boxes must match yyyy/MM/dd exactly, so a one-digit month or day is refused.
        Return Not Date.TryParseExact(txt.Text, "yyyy/MM/dd", Nothing, Globalization.DateTimeStyles.None, Nothing)
    End Function

    Private Sub Frmプリント範囲_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F12 Then
            e.Handled = True
            ' F1–F12 become 1–12 and Shift adds 12, so Shift+F3 is 15. KeyPreview lets the form
            ' see the key first, and Handled keeps it from the box.
            subKey_Out(e.KeyCode - Keys.F1 + 1 + If(e.Shift, 12, 0))
        End If
    End Sub

    Private Sub CntFP_FP_Click(intKey As Integer) Handles CntFP.FP_Click
        subKey_Out(intKey)
    End Sub

    ''' <summary>
    ''' An enabled key: the box being typed in is checked as if left, then Out(intKey) is raised.
    ''' F3 中止 then starts a new screen; Shift+F1 asks for the staff number.
    ''' </summary>
    Friend Sub subKey_Out(ByVal intKey As Integer)
        ' A disabled key does nothing, whether it comes from the keyboard or a button.
        If Not Fkey(intKey) Then
            Exit Sub
        End If
        ' When focus is still in a range box, its Leave check has not run, so it is run here
        ' before the caller sees Out.
        Dim txt As TextBox = TryCast(ActiveControl, TextBox)
        If txt IsNot Nothing AndAlso mtxtFrom.Concat(mtxtTo).Contains(txt) Then
            sub項目Check(txt)
        End If
        RaiseEvent Frmプリント範囲_Out(intKey)
        Select Case intKey
            Case 3
                ' F3 runs after the caller's Out handler, then marks the cancel and resets every
                ' box.
                mblnChk_Cancel = True
                subDisp_New()
            Case 13
                ' Cancel returns an empty string, which fails the first Like. Accepted input
                ' starts with a digit, has only digits and at most 5 of them, for example "123"
                ' becomes 123 and shows as 00123 in header slot 8.
                Dim strTanto As String = InputBox("担当者番号（０－９９９９９）", Text, Format(glngIni担当者, "00000"))
                If strTanto Like "#*" AndAlso Not strTanto Like "*[!0-9]*" AndAlso strTanto.Length <= 5 Then
                    glngIni担当者 = CLng(strTanto)
                    CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
                    CntHP.mcntHP_Disp()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' With the 部門 line's flag 10 or 11, opens the picker on the company's departments and shows
    ''' the ticked ones in lbl部門NmFrom.
    ''' </summary>
    Public Sub Sub部門自由選択()
        ' Only when the 部門 line's flag made the box read-only.
        If Not txt部門From.ReadOnly Then
            Exit Sub
        End If
        Dim objBumon As New clsBUMON.clsBUMON With {.mcnnMate = mcnnMate, .mintKaisya = Val(gobjCommDB.Xml初期設定.Xml会社)}
        Dim dtb As New DataTable
        ' All three ranges are 0–9999. The picker opens only if the fetch succeeds, and the label
        ' changes only on OK.
        If objBumon.FncBUMON_DataTable_Get_1(dtb, 0, 9999, 0, 9999, 0, 9999) AndAlso gFrm部門選択.fnc部門選択(dtb) Then
            ' Take leaves out the picker's spare last slot. Codes are joined unpadded, for example
            ' ticks on 12 and 40 give "12:name 40:name".
            lbl部門NmFrom.Text = String.Join(" ", From udt In gFrm部門選択.mudtBUMON_SET.Take(gFrm部門選択.mintBumon_Max) Where udt.blnBSEL Select udt.intCd & ":" & udt.strNm)
        End If
    End Sub
End Class
