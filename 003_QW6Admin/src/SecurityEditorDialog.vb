' Hosts the security editor control in a modal dialog and connects its OK, Apply and Cancel
' buttons and its menu items to the control's view model, which holds every user and tracks
' unsaved changes. On load the dialog subscribes to the view model's state-change event before
' calling Load, so the Apply button follows IsChanged from the start. Saving goes through
' AcceptChanges. Its failures are logged and shown, and a duplicate-username ValidationException
' changes the message box title. Legacy-database and CSV imports only add or update users in the
' view model, so they stay unsaved until accepted; OnClosing saves or prompts when edits are
' pending.
Imports System.ComponentModel
Imports Lorvilor.QualityWindow.Domain
Imports Lorvilor.QualityWindow.SecurityDomain
Imports Lorvilor.QualityWindow.SecurityModels
Imports PELTENOR.Core.Features.Users.Commands
Imports QW.Logging
Imports PELTENOR.Shared
Imports PELTENOR.UI.WinForms.Infrastructure

Public Class SecurityEditorDialog
    ''' <summary>
    ''' One logger, typed to this dialog, is shared by every save and import error path below.
    ''' </summary>
    Private ReadOnly _logger As QWLogger = New QWLogger(GetType(SecurityEditorDialog))
    ''' <summary>
    ''' Exposes the embedded editor's flag so code that opened the dialog can read, after it closes,
    ''' whether the editor asked for a logout; nothing in this dialog reads it.
    ''' </summary>
    Public ReadOnly Property RequireLogoutOnClose() As Boolean
        Get
            Return SecurityEditor1.RequireLogoutOnClose
        End Get
    End Property
    ''' <summary>
    ''' A shared constructor runs once, before the first instance is built, so module initialization
    ''' has finished before the instance constructor applies its runtime style.
    ''' </summary>
    Shared Sub New()
        ModuleInitializer.Initialize()
    End Sub
    Public Sub New()
        InitializeComponent()
        ' Styling is applied after InitializeComponent so the designer-created controls already
        ' exist.
        ModuleInitializer.SetFormRuntimeStyle(Me)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' Apply starts disabled and is enabled only by OnViewModelStateChanged once the view model
        ' reports changes.
        ApplyButton.Enabled = False
        ' The handler is attached before Load, so any state change raised while loading already
        ' updates the Apply button.
        AddHandler SecurityEditor1.ViewModel.ViewModelStateChanged, AddressOf OnViewModelStateChanged
        SecurityEditor1.ViewModel.Load()
    End Sub

    ''' <summary>
    ''' Runs on every close path. When edits are pending and DialogResult is Cancel (the Cancel
    ''' button, or the close box of a modal dialog), the user chooses Yes, No or Cancel. Cancel
    ''' keeps the dialog open, No discards the edits through RejectChanges and lets it close, and
    ''' Yes falls through to the save. With any other DialogResult, such as OK, pending edits are
    ''' saved without asking.
    ''' </summary>
    Protected Overrides Sub OnClosing(e As System.ComponentModel.CancelEventArgs)
        If SecurityEditor1.ViewModel.IsChanged Then
            Dim result As DialogResult
            If Me.DialogResult = DialogResult.Cancel Then
                result = MessageBox.Show("Save changes to security configuration?", "Security", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                If result = DialogResult.Cancel Then
                    e.Cancel = True
                    ' Setting e.Cancel and returning keeps the dialog open with all edits intact.
                    Return
                ElseIf result = Windows.Forms.DialogResult.No Then
                    SecurityEditor1.ViewModel.RejectChanges()
                    Return
                End If
            End If
            ' Error boxes use the form caption unless the failure is a duplicate-username
            ' validation.
            Dim title = Text
            Try
                SecurityEditor1.ViewModel.AcceptChanges()
            Catch ex As ValidationException
                If ex.IsDuplicate Then
                    title = "Duplicate Usernames Found"
                End If
                _logger.LogError(ex, "Error saving security configuration.")

                MessageBox.Show(ex.Message, title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' A failed save cancels the close so the user can correct the data instead of
                ' losing it.
                e.Cancel = True
            Catch ex As Exception
                _logger.LogError(ex, "Error saving security configuration.")
                MessageBox.Show(ex.Message, title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                e.Cancel = True
            End Try
        End If
        ' The base call comes after the prompt and the save so Closing subscribers see the final
        ' value of e.Cancel.
        MyBase.OnClosing(e)
    End Sub

    ''' <summary>
    ''' Saves only when something changed, then sets DialogResult to OK and closes. Because
    ''' DialogResult is no longer Cancel, OnClosing will not show the Yes/No/Cancel prompt.
    ''' </summary>
    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click

        Dim titleMessage = Text
        Try

            If SecurityEditor1.ViewModel.IsChanged Then
                SecurityEditor1.ViewModel.AcceptChanges()
            End If
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As ValidationException
            If ex.IsDuplicate Then
                titleMessage = "Duplicate Usernames Found"
            End If
            _logger.LogError(ex, "Error saving security configuration.")
            MessageBox.Show(ex.Message, titleMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Returning here leaves DialogResult and the form untouched, so the dialog stays open
            ' for correction.
            Return
        Catch ex As Exception
            _logger.LogError(ex, "Error saving security configuration.")

            MessageBox.Show(ex.Message, titleMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

    End Sub


    ''' <summary>
    ''' Saves without closing and shows a wait cursor during AcceptChanges. Finally restores the
    ''' cursor and moves focus to OK whether or not the save succeeded. Apply's enabled state is
    ''' left to the view model's state-change event rather than set here.
    ''' </summary>
    Private Sub ApplyButton_Click(sender As Object, e As EventArgs) Handles ApplyButton.Click
        Dim titleMessage = Text
        Try
            Cursor.Current = Cursors.WaitCursor
            SecurityEditor1.ViewModel.AcceptChanges()
        Catch ex As ValidationException
            If ex.IsDuplicate Then
                titleMessage = "Duplicate Usernames Found"
            End If
            _logger.LogError(ex, "Error saving security configuration.")
            MessageBox.Show(ex.Message, titleMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(ex.Message, titleMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
            _logger.LogError(ex, "Error saving security configuration.")

        Finally
            OKButton.Focus()
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Cancel only sets the result and closes; pending edits are then handled by the prompt in
    ''' OnClosing.
    ''' </summary>
    Private Sub CancelButton_Click(sender As Object, e As EventArgs) Handles CancelButton.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Raised by the view model; mirrors IsChanged onto the Apply button in both directions.
    ''' </summary>
    Private Sub OnViewModelStateChanged(sender As Object, e As EventArgs)
        If SecurityEditor1.ViewModel.IsChanged Then
            ApplyButton.Enabled = True
        Else
            ApplyButton.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Loads a legacy configuration with ConfigFile, reads the SECURITYFILE path from its SYSTEM
    ''' section and imports users from that file through SecurityDataService. A missing section or
    ''' an empty path produces an information message and imports nothing.
    ''' </summary>
    Private Sub ImportLegacyToolstripMenuItem_Click(sender As Object, e As EventArgs) Handles ImportLegacyToolstripMenuItem.Click
        Try
            Dim cfIO = New QWAppConfig60.ConfigFile()
            cfIO.ProductName = "QW50"
            cfIO.ApplicationName = "QW50SHARED"
            cfIO.Load()
            If cfIO.HasSection("SYSTEM") Then
                Dim securityfile = DirectCast(cfIO.GetSection("SYSTEM"), QWAppConfig60._ConfigSection).GetProperty("SECURITYFILE", "")
                If Not String.IsNullOrEmpty(securityfile) Then
                    Try
                        ' The inner Try reports a failed read of the legacy database as a warning.
                        ' Failures while reading the configuration reach the outer handler and are
                        ' shown as errors.
                        Using dataService = New SecurityDataService()
                            Dim allUsers = SecurityEditor1.ViewModel.AllUsers
                            Dim users = dataService.ImportLegacyDatabase(securityfile)
                            Dim importedUserCount = 0
                            Dim existingUserCount = 0
                            For Each user In users
                                ' Usernames match case-insensitively with invariant culture, so a
                                ' legacy "JSmith" matches an existing "jsmith". Matching users are
                                ' only counted as skipped and are never overwritten.
                                Dim existingUser = allUsers.FirstOrDefault(Function(u) u.UserName.Equals(user.UserName, StringComparison.InvariantCultureIgnoreCase))
                                If existingUser Is Nothing Then
                                    Dim newUser = New SecurityUserViewModel()
                                    newUser.FromModel(user)
                                    ' Users are added to the view model only; nothing is persisted
                                    ' until changes are accepted.
                                    SecurityEditor1.ViewModel.AllUsers.Add(newUser)
                                    importedUserCount += 1
                                Else
                                    existingUserCount += 1
                                End If
                            Next
                            ' Builds the summary from both counts. For example, 3 imported and 2
                            ' skipped yields both sentences, while 0 and 0 yields only the
                            ' sentence naming the file.
                            Dim messages = ""
                            If importedUserCount > 0 Then
                                messages = $"{importedUserCount} user(s) were successfully imported.{vbCrLf}{vbCrLf}"
                            End If
                            If existingUserCount > 0 Then
                                messages = $"{messages}{existingUserCount} existingUsers(s) were skipped due to existing records with same username."
                            End If
                            If existingUserCount = 0 AndAlso importedUserCount = 0 Then
                                messages = $"We did not find any users to import from file: {securityfile}"
                            End If
                            If messages.Length > 0 Then
                                MessageBox.Show($"{messages}{vbCrLf}{vbCrLf}Please review and accept changes.", "Security Editor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        End Using
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, "Security Editor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        _logger.LogError(ex, "Error importing legacy security configuration.")
                    End Try
                Else
                    MessageBox.Show("Security file not defined in legacy configuration file.", "Security Editor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                MessageBox.Show("Legacy configuration file missing SYSTEM section.", "Security Editor", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            _logger.LogError(ex, "[{name}], Error importing legacy security configuration.", NameOf(ImportLegacyToolstripMenuItem_Click))
            MessageBox.Show($"The following error occurred attempting to import legacy security information:{vbCrLf}{vbCrLf}{ex.Message}", "Security Editor", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the options dialog modally, owned by this form; the Using block disposes it
    ''' afterwards.
    ''' </summary>
    Private Sub OptionsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OptionsToolStripMenuItem.Click
        Using dlg = New SecurityOptionsDialog
            dlg.ShowDialog(Me)
        End Using

    End Sub

    ''' <summary>
    ''' An empty filename from the save prompt returns quietly. Otherwise the view model writes the
    ''' CSV and the file is passed to Utils.StartProcess with the Open verb; failures in any step
    ''' are logged and shown.
    ''' </summary>
    Private Sub ExportToCSVToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExportToCSVToolStripMenuItem.Click
        Dim filename = ""
        Try
            filename = Utils.GetSaveFileNameCSV()
            If String.IsNullOrEmpty(filename) Then Return
            SecurityEditor1.ViewModel.ExportToCSV(filename)
            Utils.StartProcess(filename, "", "", "Open")
        Catch ex As Exception
            _logger.LogError(ex, "[{name}], Error exporting security configuration to CSV.", NameOf(ExportToCSVToolStripMenuItem_Click))
            MessageBox.Show($"The following error occurred attempting to export to CSV:{vbCrLf}{vbCrLf}{ex.Message}", "Security Editor", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Picks a file, with an empty choice giving a warning. It then runs CSVUserImportCommand and
    ''' reports a failed result using its FailureCode and Message. Rows from a successful parse are
    ''' merged into the view model's users, matched by username case-insensitively, and a
    ''' per-category summary is shown at the end.
    ''' </summary>
    Private Sub ImportFromCSVToolStripMenuItem_Click()
        Try
            Dim filename = Utils.GetOpenFileNameCSV()
            If String.IsNullOrEmpty(filename) Then
                MessageBox.Show($"You need to provide a file to import.", "CSV Import - Security Users", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            Dim allUsers = SecurityEditor1.ViewModel.AllUsers
            Dim command = New CSVUserImportCommand()

            Dim result As OperationResult = command.Execute(New CSVUserImportCommand.Options With {.Filename = filename})
            If Not result.Success Then
                MessageBox.Show($"The following error occurred attempting to import from CSV:{vbCrLf}{vbCrLf}{result.FailureCode}{vbCrLf}{result.Message}", "Security Editor", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            Dim importedUserCount = 0
            Dim updatedUserCount = 0
            Dim unchangedUserCount = 0
            Dim existingUserCount = 0
            Dim missingUsernameCount = 0
            Dim updateExistingChoice As Boolean = False
            ' Asked once, after a successful parse and before the loop, even if no row matches an
            ' existing user; the one answer applies to every row.
            If MessageBox.Show("If any users in the CSV already exist, do you want to update their information instead of skipping them?", "CSV Import - Security Users", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                updateExistingChoice = True
            End If
            For Each user In command.ImportedUsers
                ' A row without a username cannot be matched or added, so it is only counted and
                ' reported.
                If String.IsNullOrEmpty(user.UserName) Then
                    ' This should not happen, but if it does, skip the user.
                    missingUsernameCount += 1
                    Continue For
                End If
                Dim importedUser = allUsers.FirstOrDefault(Function(u) u.UserName.Equals(user.UserName, StringComparison.InvariantCultureIgnoreCase))
                If importedUser Is Nothing Then
                    Dim newUser = New SecurityUserViewModel()
                    ' The row's ImportedColumns are passed along with it. The password is set
                    ' separately and only when the cell is non-empty, so a blank password cell
                    ' leaves the password unset.
                    newUser.FromCSVImportUser(user, command.ImportedColumns)
                    If Not String.IsNullOrEmpty(user.Password) Then
                        newUser.SetPassword(user.Password)
                    End If
                    SecurityEditor1.ViewModel.AllUsers.Add(newUser)
                    importedUserCount += 1
                Else
                    If updateExistingChoice Then
                        importedUser.FromCSVImportUser(user, command.ImportedColumns)
                        If Not String.IsNullOrEmpty(user.Password) Then
                            importedUser.SetPassword(user.Password)
                        End If
                        ' Checking IsChanged after applying the row separates real updates from
                        ' rows that matched the existing data, which are counted as unchanged.
                        If importedUser.IsChanged Then
                            updatedUserCount += 1
                        Else
                            unchangedUserCount += 1
                        End If
                    Else
                        existingUserCount += 1
                    End If
                End If
            Next
            Dim messages = ""
            If importedUserCount > 0 Then
                ' Each category adds one line ending in a single line break; categories with a
                ' zero count add nothing.
                messages = $"{importedUserCount} user(s) were successfully imported.{vbCrLf}"
            End If
            If updatedUserCount > 0 Then
                messages = $"{messages}{updatedUserCount} user(s) were updated.{vbCrLf}"
            End If
            If unchangedUserCount > 0 Then
                messages = $"{messages}{unchangedUserCount} existing user(s) had no changes.{vbCrLf}"
            End If
            If existingUserCount > 0 Then
                messages = $"{messages}{existingUserCount} existing users(s) were skipped due to existing records with same username.{vbCrLf}"
            End If
            If missingUsernameCount > 0 Then
                messages = $"{messages}{missingUsernameCount} user(s) were skipped due to missing username in import file.{vbCrLf}"
            End If
            ' Only imports and updates count as changes. For example, 0 imported, 0 updated and 4
            ' skipped shows the skipped line followed by the no-changes sentence; otherwise the
            ' summary ends with the review prompt.
            If updatedUserCount = 0 AndAlso importedUserCount = 0 Then
                messages = $"{messages}{vbCrLf}The import from file: {filename} had no changes."
            Else
                messages = $"{messages}{vbCrLf}Please review and accept changes."
            End If

            MessageBox.Show($"{messages}", "CSV Import - Security Users", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            _logger.LogError(ex, "[{name}], Error importing security configuration from CSV.", NameOf(ImportFromCSVToolStripMenuItem_Click))
            MessageBox.Show($"The following error occurred attempting to import from CSV:{vbCrLf}{vbCrLf}{ex.Message}", "Security Editor", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub SecurityEditorDialog_FormClosed()
    End Sub
End Class
