''' <summary>
''' Collects a user name and password for a login view and leaves the actual check to whatever
''' handles its Authenticate event. Pressing OK raises Authenticate. Handlers may set Cancel to keep
''' the dialog open and CancelMessage to show an error; otherwise the dialog closes with OK. Callers
''' open it through ShowDialogView with a native window handle as owner, then read UserName,
''' Password and UseWindowsAuthentication. The change-password button only raises
''' ChangePasswordRequested, and it is disabled while Windows authentication is checked.
''' </summary>
Friend Class AuthDialog
    Implements ILoginDialogView

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If OnAuthenticate() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            ' A rejected attempt clears both fields and moves focus back to the user name, so the
            ' user retypes both values from the start.
            UserNameTextBox.Clear()
            PasswordTextBox.Clear()
            UserNameTextBox.Focus()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Public ReadOnly Property UserName() As String Implements ILoginDialogView.UserName
        Get
            Return UserNameTextBox.Text
        End Get
    End Property

    Public Function ShowDialogView(owner As IntPtr) As System.Windows.Forms.DialogResult Implements ILoginDialogView.ShowDialogView
        ' The raw handle is wrapped so that a native window can act as the modal owner of this
        ' form.
        Return MyBase.ShowDialog(New Win32WindowHandleWrapper(owner))
    End Function

    Public ReadOnly Property Password() As String Implements ILoginDialogView.Password
        Get
            Return PasswordTextBox.Text
        End Get
    End Property

    Private Function OnAuthenticate() As Boolean
        Dim e As New AuthenticateEventArgs(False)

        ' With no handler attached, RaiseEvent does nothing, so e keeps the values it was
        ' constructed with.
        RaiseEvent Authenticate(Me, e)

        ' The message is shown whenever a handler set one, even if it did not cancel, so a warning
        ' can appear on a login that then succeeds.
        If Not String.IsNullOrEmpty(e.CancelMessage) Then
            MessageBox.Show(e.CancelMessage, "Authentication Error", _
                             MessageBoxButtons.OK, _
                             MessageBoxIcon.Error)
        End If
        If e.Cancel Then Return False
        Return True
    End Function

    Private Sub RaiseChangePasswordRequested() 
        RaiseEvent ChangePasswordRequested(Me, EventArgs.Empty)
    End Sub

    Public Event Authenticate As IRaisesAuthenticationEvent.AuthenticateEventHandler Implements IRaisesAuthenticationEvent.Authenticate

    Public Event ChangePasswordRequested As ILoginDialogView.ChangePasswordRequestedEventHandler Implements ILoginDialogView.ChangePasswordRequested

    Public Property Caption() As String Implements ILoginDialogView.Caption
        Get
            Return Me.Text
        End Get
        Set(ByVal value As String)
            Me.Text = value
        End Set
    End Property

    Public Property Prompt() As String Implements ILoginDialogView.Prompt
        Get
            Return AuthPromptLabel.Text
        End Get
        Set(ByVal value As String)
            AuthPromptLabel.Text = value
        End Set
    End Property

    Public Property UseWindowsAuthentication() As Boolean Implements ILoginDialogView.UseWindowsAuthentication
        Get
            Return UseWindowsAuthenticationCheckBox.Checked
        End Get
        Set(ByVal value As Boolean)
            UseWindowsAuthenticationCheckBox.Checked = value
        End Set
    End Property

    Private Sub ShowPasswordCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowPasswordCheckBox.CheckedChanged
        If ShowPasswordCheckBox.Checked Then
            ' Checking the box shows the typed password in plain text, and unchecking it masks the
            ' password again.
            PasswordTextBox.UseSystemPasswordChar = False
        Else
            PasswordTextBox.UseSystemPasswordChar = True
        End If
    End Sub

    Private Sub ChangePasswordButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangePasswordButton.Click

        RaiseChangePasswordRequested()

    End Sub

    Private Sub UserNameTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles UserNameTextBox.Enter
        ' Selecting all text on entry lets the first keystroke replace the previous value.
        UserNameTextBox.SelectAll()
    End Sub

    Private Sub PasswordTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PasswordTextBox.Enter
        PasswordTextBox.SelectAll()
    End Sub

    Private Sub UseWindowsAuthenticationCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseWindowsAuthenticationCheckBox.CheckedChanged


        ' A change-password request can only be made while Windows authentication is unchecked.
        If UseWindowsAuthenticationCheckBox.Checked Then
            ChangePasswordButton.Enabled = False
        Else
            ChangePasswordButton.Enabled = True
        End If
    End Sub

End Class
