''' <summary>
''' Asks for the user name, the old password and the new one twice. OK changes the password
''' through the provider; on a refusal the dialog says why and stays open.
''' </summary>
Friend Class ChangePasswordDialog
    Inherits Form

    Friend ReadOnly UserNameTextBox As New TextBox
    Friend ReadOnly OldPasswordTextBox As New TextBox With {.UseSystemPasswordChar = True}
    Friend ReadOnly NewPasswordTextBox As New TextBox With {.UseSystemPasswordChar = True}
    Friend ReadOnly ConfirmPasswordTextBox As New TextBox With {.UseSystemPasswordChar = True}
    ''' <summary>
    ''' The provider does the password change and supplies the text of any refusal; it comes from
    ''' the caller and is not disposed by the dialog.
    ''' </summary>
    Private ReadOnly _provider As SecurityProvider

    Friend Sub New(provider As SecurityProvider, userName As String)
        _provider = provider
        Text = "Change Password"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Drawing.Size(300, 250)
        UserNameTextBox.Text = userName
        Dim layout As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .Padding = New Padding(10)}
        ' Each pair is added label first and box second, so the top-down flow stacks every label
        ' above its box; a width of 270 fits inside the 300-wide client area less 10 of padding on
        ' each side.
        For Each field In {("User name:", UserNameTextBox), ("Old password:", OldPasswordTextBox), ("New password:", NewPasswordTextBox), ("Confirm new password:", ConfirmPasswordTextBox)}
            layout.Controls.Add(New Label With {.Text = field.Item1, .AutoSize = True})
            field.Item2.Width = 270
            layout.Controls.Add(field.Item2)
        Next
        ' OK has no DialogResult of its own, so a click does not close the dialog; only
        ' OK_Button_Click closes it, by setting DialogResult after a successful change, while
        ' Cancel closes through its own DialogResult.
        Dim okButton As New Button With {.Text = "OK"}
        Dim cancelButton As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        AddHandler okButton.Click, AddressOf OK_Button_Click
        Dim buttons As New FlowLayoutPanel With {.AutoSize = True}
        buttons.Controls.AddRange({okButton, cancelButton})
        layout.Controls.Add(buttons)
        Controls.Add(layout)
        AcceptButton = okButton
        Me.CancelButton = cancelButton
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs)
        ' The confirmation is checked first, so a mismatch never reaches the provider and leaves
        ' its LastErrorCode untouched.
        If NewPasswordTextBox.Text <> ConfirmPasswordTextBox.Text Then
            MessageBox.Show("The new password and its confirmation do not match.", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf _provider.ChangePassword(UserNameTextBox.Text, OldPasswordTextBox.Text, NewPasswordTextBox.Text) Then
            DialogResult = DialogResult.OK
        Else
            ' ChangePassword returns False when the old password fails to authenticate, and that
            ' authentication set the code shown here; 1326, for example, reads "The password is
            ' incorrect." The dialog stays open for another try.
            MessageBox.Show(_provider.LastErrorCodeMessage, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

End Class
