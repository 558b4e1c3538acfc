''' <summary>
''' The foot of a screen: the status line, the progress bar and the function keys, 1–12 for F1–F12
''' and 13–24 for Shift+F1–F12. A click on an enabled key raises FP_Click with its number.
''' </summary>
Public Class CntFP
    Inherits UserControl

    Public Event FP_Click(ByVal intKey As Integer)

    Public mcntFPintF_FUNC(24) As Boolean
    Public mcntFPstrL_NAME(24) As String
    Public mcntFPstrB_NAME(24) As String
    Public mcntFPcolBColor(24) As Color
    Public mcntFPcolFColor(24) As Color
    Public mcntFPstrMsg As String
    ''' <summary>0 the maximum, 1 the value.</summary>
    Public mcntFPintPbar(1) As Integer
    Friend btnF(24) As Button
    Friend lblMsg As New Label With {.Location = New Point(8, 4), .Size = New Size(760, 20)}
    Private pbr As New ProgressBar With {.Location = New Point(780, 4), .Size = New Size(220, 16)}

    Public Sub New()
        Dock = DockStyle.Bottom
        Height = 124
        Controls.Add(lblMsg)
        Controls.Add(pbr)
        For intI As Integer = 1 To 24
            btnF(intI) = New Button With {.Tag = intI, .Size = New Size(80, 44), .TabStop = False,
                .Location = New Point(8 + ((intI - 1) Mod 12) * 83, 28 + ((intI - 1) \ 12) * 47)}
            AddHandler btnF(intI).Click, Sub(sender As Object, e As EventArgs) RaiseEvent FP_Click(sender.Tag)
            Controls.Add(btnF(intI))
        Next
    End Sub

    Public Sub mcntFP_Init()
        For intI As Integer = 0 To 24
            mcntFPintF_FUNC(intI) = False
            mcntFPstrL_NAME(intI) = ""
            mcntFPstrB_NAME(intI) = ""
            mcntFPcolBColor(intI) = SystemColors.Control
            mcntFPcolFColor(intI) = SystemColors.ControlText
        Next
        mcntFPstrMsg = ""
    End Sub

    ''' <summary>1 draws the keys, 5 shows mcntFPstrMsg, 6 shows the progress.</summary>
    Public Sub cntsubFP_Disp(ByVal intMode As Integer)
        Select Case intMode
            Case 1
                For intI As Integer = 1 To 24
                    btnF(intI).Text = mcntFPstrL_NAME(intI) & vbNewLine & mcntFPstrB_NAME(intI)
                    btnF(intI).BackColor = mcntFPcolBColor(intI)
                    btnF(intI).ForeColor = mcntFPcolFColor(intI)
                    btnF(intI).Visible = intI <= 12 OrElse mcntFPstrB_NAME(intI) <> ""
                Next
            Case 5
                lblMsg.Text = mcntFPstrMsg
            Case 6
                pbr.Maximum = Math.Max(mcntFPintPbar(0), 0)
                pbr.Value = Math.Min(Math.Max(mcntFPintPbar(1), 0), pbr.Maximum)
        End Select
    End Sub
End Class
