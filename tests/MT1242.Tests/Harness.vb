<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs MT1242 as its Main does, with fresh shared objects, while a timer plays the steps one a tick
''' inside whatever window is modal at the time. A step returns False to be tried again next tick.
''' </summary>
Public Module Harness
    Public ReadOnly IniFile As String = Application.StartupPath & "/INI/初期設定.xml"
    Public ReadOnly DefFile As String = Application.StartupPath & "/INI/MT1242_部門値引率即変更.xml"
    Public ReadOnly Shift_JIS As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>Settings, screen definition and department master back as shipped.</summary>
    Public Sub Reset()
        File.Copy(Application.StartupPath & "/shipped/初期設定.xml", IniFile, True)
        File.Delete(DefFile)
        Sql("DELETE FROM S_BUMON; UPDATE M_BUMON SET NBRITU = 0, NBSDATE = 0, NBEDATE = 0, TNMTNO = 0, PGMID = ' '")
    End Sub

    Public Function Sql(ByVal strSQL As String) As DataTable
        Dim dtb As New DataTable
        Using cnn As New Npgsql.NpgsqlConnection("Host=localhost;Database=mt1242;Username=mt1242;Password=mt1242"),
              dap As New Npgsql.NpgsqlDataAdapter(strSQL, cnn)
            dap.Fill(dtb)
        End Using
        Return dtb
    End Function

    Public Sub Run(ParamArray steps() As Func(Of Boolean))
        gobjCommDB = New clsCommDB.clsCommDB
        gobjBumon = New clsBUMON.clsBUMON
        gobjSystm = New clsSYSTM.clsSYSTM
        gobjTenpo = New clsTENPO
        gobjTanto = New clsTANTO
        gobjSyohn = New clsSYOHN
        gobjKyaku = New clsKYAKU
        gobjSNAME = New clsSNAME
        gFrmMs_Get = New FrmMs_Get
        gFrmモニター明細 = New Frmモニター明細
        gFrmプリント範囲 = New Frmプリント範囲.Frmプリント範囲
        Dim intNext As Integer = 0
        Dim blnPending As Boolean
        Dim exErr As Exception = Nothing
        Dim datLast As Date = Now
        Dim tmr As New Timer With {.Interval = 100}
        ' Mono fires no timer again while its own tick runs, so each step runs from a timer of its own
        ' and this one goes on ticking in the modal windows a step opens.
        AddHandler tmr.Tick,
            Sub()
                If exErr Is Nothing AndAlso Now > datLast.AddSeconds(30) Then
                    exErr = New TimeoutException("step " & intNext & " waited 30 s; open: " & String.Join(",", Application.OpenForms.Cast(Of Form).Select(Function(f) f.GetType.Name)))
                    Application.Exit()
                End If
                If blnPending OrElse intNext >= steps.Length OrElse exErr IsNot Nothing Then Return
                Dim intMe As Integer = intNext
                Dim tmrStep As New Timer With {.Interval = 1}
                intNext += 1
                blnPending = True
                AddHandler tmrStep.Tick,
                    Sub()
                        tmrStep.Dispose()
                        blnPending = False
                        Try
                            If steps(intMe)() Then
                                datLast = Now
                            ElseIf intNext = intMe + 1 Then
                                intNext = intMe
                            End If
                        Catch ex As Exception
                            exErr = ex
                            Application.Exit()
                        End Try
                    End Sub
                tmrStep.Start()
            End Sub
        ' An exception the screen raises fails the run as a failed step does.
        Dim onError As Threading.ThreadExceptionEventHandler =
            Sub(sender, e)
                exErr = If(exErr, e.Exception)
                Application.Exit()
            End Sub
        AddHandler Application.ThreadException, onError
        tmr.Start()
        Main()
        tmr.Stop()
        RemoveHandler Application.ThreadException, onError
        If exErr IsNot Nothing Then Throw New Exception("step failed", exErr)
        Assert.True(intNext = steps.Length, "the program ended at step " & intNext)
    End Sub

    Public Function Act(ByVal a As Action) As Func(Of Boolean)
        Return Function()
                   a()
                   Return True
               End Function
    End Function

    Public Function Key(ByVal intKey As Integer) As Func(Of Boolean)
        Return Act(Sub() gFrmプリント範囲.subKey_Out(intKey))
    End Function

    Public Function Find(Of T As Form)(Optional ByVal strType As String = "") As T
        Return Application.OpenForms.OfType(Of T).FirstOrDefault(Function(f) f.GetType.FullName.Contains(strType))
    End Function

    ''' <summary>Waits for the open form of type T, then does a with it.</summary>
    Public Function OnForm(Of T As Form)(ByVal a As Action(Of T), Optional ByVal strType As String = "") As Func(Of Boolean)
        Return Function()
                   Dim frm As T = Find(Of T)(strType)
                   If frm Is Nothing Then Return False
                   a(frm)
                   Return True
               End Function
    End Function

    ''' <summary>Waits for the new screen of a dialog that opens no picker.</summary>
    Public Function NewScreen() As Func(Of Boolean)
        Return Function() gFrmプリント範囲.Visible AndAlso gFrmプリント範囲.txt部門From.Focused
    End Function

    ''' <summary>Ticks the departments cds in the picker and presses OK.</summary>
    Public Function Pick(ParamArray cds() As Integer) As Func(Of Boolean)
        Return OnForm(Of Frmプリント範囲.Frm部門選択)(
            Sub(frm)
                For intI As Integer = 0 To frm.lst部門.Items.Count - 1
                    frm.lst部門.SetItemChecked(intI, cds.Contains(CInt(Left(frm.lst部門.Items(intI), 4))))
                Next
                frm.btnOK.PerformClick()
            End Sub)
    End Function

    ''' <summary>Waits for a message box, passes its text to check and closes it.</summary>
    Public Function Msg(ByVal check As Action(Of String)) As Func(Of Boolean)
        Return OnForm(Of Form)(
            Sub(frm)
                check(frm.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm))
                frm.Controls.OfType(Of Button).First.PerformClick()
            End Sub, "MessageBox")
    End Function

    ''' <summary>Answers the open file dialog with strFile, or cancels it when strFile is Nothing.</summary>
    Public Function SaveAs(ByVal strFile As String) As Func(Of Boolean)
        Return OnForm(Of Form)(
            Sub(frm)
                If strFile Is Nothing Then
                    frm.Controls.OfType(Of Button).First(Function(b) b.Text = "Cancel").PerformClick()
                Else
                    frm.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle <> ComboBoxStyle.DropDownList).Text = strFile
                    frm.Controls.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
                End If
            End Sub, "DialogForm")
    End Function

    Public Function Status() As String
        Return gFrmプリント範囲.CntFP.lblMsg.Text
    End Function
End Module
