' Shows and edits the security settings held by a SecurityDataService, and can start a security
' database optimization. OnLoad copies the service's settings into check boxes, and the OK handler
' writes the check box states back. Each of these opens its own service instance inside a Using
' block. The optimize handler asks for confirmation, then runs a command on a background task
' while the dialog's controls show that work is in progress.
Imports Lorvilor.QualityWindow.Domain
Imports Lorvilor.QualityWindow.SecurityDomain
Imports PELTENOR.Shared

Public Class SecurityOptionsDialog

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Using dataService As New SecurityDataService

            AuthStartupCheckBox.Checked = dataService.AuthenticateOnStartup
            AllowPreviouvValueCheckBox.Checked = dataService.AllowPreviousValue
            AllowAdminOverrideProtectedFieldsCheckBox.Checked = dataService.AllowAdminOverrideProtectedFields
            ' The authentication mode maps to one check box: Basic leaves it unchecked, and any
            ' other mode checks it.
            If dataService.AuthenticationMode = SecurityAuthenticationModeConstants.Basic Then
                AuthWindowsCheckBox.Checked = False
            Else
                AuthWindowsCheckBox.Checked = True
            End If
        End Using
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Using dataService As New SecurityDataService
            dataService.AuthenticateOnStartup = AuthStartupCheckBox.Checked

            dataService.AllowPreviousValue = AllowPreviouvValueCheckBox.Checked
            dataService.AllowAdminOverrideProtectedFields = AllowAdminOverrideProtectedFieldsCheckBox.Checked
            ' This is the reverse of the mapping in OnLoad. Unchecked saves Basic and checked
            ' saves Windows, so any non-Basic mode loaded at startup is saved back as Windows.
            If AuthWindowsCheckBox.Checked = False Then
                dataService.AuthenticationMode = SecurityAuthenticationModeConstants.Basic
            Else
                dataService.AuthenticationMode = SecurityAuthenticationModeConstants.Windows
            End If
        End Using

        ' The caller sees OK only after the Using block has finished writing the settings.
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Async Sub Optimize_Button_Click(sender As Object, e As EventArgs)
        If MessageBox.Show("This will optimize the security database and reclaim any unused space." & vbCrLf & vbCrLf &
        "Do you want to continue?", "Optimize Database",
        MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
            Try

                ' Disabling the button first prevents a second run from starting while one is in
                ' progress.
                Optimize_Button.Enabled = False
                Cursor = Cursors.WaitCursor
                StatusLabel.Text = "Optimizing security database..."
                StatusLabel.Visible = True
                Dim command As New PELTENOR.Core.Features.Users.Commands.OptimizeSecurityDBCommand()
                ' Execute runs off the UI thread, and Await resumes on the UI thread, so the
                ' message boxes and controls below are updated there.
                Dim result = Await Task.Run(Function() command.Execute())
                ' A reported failure shows result.Message, while a thrown exception falls to the
                ' Catch.
                If result.Success Then
                    MessageBox.Show("The security database has been optimized.", "Optimize Database", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show($"An error occurred while optimizing the security database: {result.Message}", "Optimize Database", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

            Catch ex As Exception
                MessageBox.Show($"An unexpected error occurred while optimizing the security database: {ex.Message}", "Optimize Database", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' Finally restores the cursor, status label and button whatever the outcome.
                Cursor = Cursors.Default
                StatusLabel.Visible = False
                Optimize_Button.Enabled = True
            End Try
        End If
    End Sub

End Class
