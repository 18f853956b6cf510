Namespace Global.TCS
''' <summary>
''' TextBox that filters typing: Numerico lets only digits through, CaratteriConsentiti, when
''' set, only its own characters. Control keys such as backspace always pass.
''' </summary>
Public Class TCSEdit2005
    Inherits TextBox

    Public Property Numerico As Boolean
    Public Property CaratteriConsentiti As String

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        If Not Char.IsControl(e.KeyChar) Then
            If Numerico And Not Char.IsDigit(e.KeyChar) Then e.Handled = True
            If CaratteriConsentiti <> "" AndAlso CaratteriConsentiti.IndexOf(e.KeyChar) < 0 Then e.Handled = True
        End If
        MyBase.OnKeyPress(e)
    End Sub

End Class
End Namespace
