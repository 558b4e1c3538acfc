''' <summary>
''' The header of a screen: 0 title, 1 program name, 2 version, 3–4 store, 5–6 terminal,
''' 7–8 staff, 9–10 spare, 11 printer.
''' </summary>
Public Class CntHP
    Inherits UserControl

    Public mcntHP_NAME(11) As String
    Private mlblName(11) As Label

    Public Sub New()
        Dock = DockStyle.Top
        Height = 64
        BackColor = Color.Navy
        For intI As Integer = 0 To 11
            mlblName(intI) = New Label With {.AutoSize = True, .ForeColor = Color.White}
            Controls.Add(mlblName(intI))
        Next
        mlblName(0).Font = New Font(Font.FontFamily, 16, FontStyle.Bold)
        mlblName(0).Location = New Point(8, 8)
        mlblName(1).Location = New Point(760, 6)
        mlblName(2).Location = New Point(880, 6)
        For intI As Integer = 3 To 11
            ' Labels 3 to 11 step 70 px from x 400, with each even index pulled 10 px left so each
            ' pair closes up: 3 at 400, 4 at 460, 5 at 540, 6 at 600. Label 11 would land at 960
            ' here.
            mlblName(intI).Location = New Point(400 + (intI - 3) * 70 + If(intI Mod 2 = 0, -10, 0), 40)
        Next
        ' Moves label 11 off the row the loop gave it, so it sits under the program name.
        mlblName(11).Location = New Point(760, 24)
    End Sub

    Public Sub mcntHP_Init()
        ' Every name becomes Nothing, which mcntHP_Disp then shows as an empty label.
        Array.Clear(mcntHP_NAME, 0, mcntHP_NAME.Length)
    End Sub

    Public Sub mcntHP_Disp()
        For intI As Integer = 0 To 11
            mlblName(intI).Text = mcntHP_NAME(intI)
        Next
    End Sub
End Class
