''' <summary>
''' A numeric text box: it takes digits, and the point when NnsDecimal > 0, formats its value with
''' NnsFormat when left, and tells whether the value lies within NnsMinValue–NnsMaxValue.
''' </summary>
Public Class NnsTextBox
    Inherits TextBox

    Public NnsDecimal As Integer
    Public NnsMinValue As Decimal
    Public NnsMaxValue As Decimal = Decimal.MaxValue
    Public NnsFormat As String = ""

    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        If Not (Char.IsControl(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) OrElse (e.KeyChar = "."c AndAlso NnsDecimal > 0 AndAlso Not Text.Contains("."))) Then
            e.Handled = True
        End If
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub OnLeave(e As EventArgs)
        If NnsFormat <> "" AndAlso IsNumeric(Text) Then
            Text = Format(CDec(Text), NnsFormat)
        End If
        MyBase.OnLeave(e)
    End Sub

    ''' <summary>True when the box holds a number within NnsMinValue–NnsMaxValue.</summary>
    Public Function NnsValid() As Boolean
        Return IsNumeric(Text) AndAlso CDec(Text) >= NnsMinValue AndAlso CDec(Text) <= NnsMaxValue
    End Function
End Class
