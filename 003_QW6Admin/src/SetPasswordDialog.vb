''' <summary>
''' Asks for a new password twice; Password is the text once both agree.
''' </summary>
Public Class SetPasswordDialog
    Inherits OkCancelDialog

    Private ReadOnly _Password As TextBox
    Private ReadOnly _Confirm As TextBox

    Public Sub New()
        Text = "Set Password"
        _Password = AddRow("Password:", New TextBox With {.UseSystemPasswordChar = True})
        _Confirm = AddRow("Confirm password:", New TextBox With {.UseSystemPasswordChar = True})
    End Sub

    Public ReadOnly Property Password As String
        Get
            Return _Password.Text
        End Get
    End Property

    Protected Overrides Function ValidateInput() As String
        Return If(_Password.Text = _Confirm.Text, Nothing, "The passwords do not match.")
    End Function

End Class
