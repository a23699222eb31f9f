' Edits the SMTP settings held in AdminViewModel.Instance.Settings.EmailServerOptions and can send
' a test message with whatever values are currently typed. Load copies the stored settings into
' the controls. Save validates the fields, writes them back to that shared settings object and
' calls its Save. Two toolbar buttons switch between a settings page and a test page, because the
' tab headers are clipped away. The test page shows a read-only copy of the entered values, and
' the test send passes them to EmailNotificationChannel without saving anything.
Imports PELTENOR.Core.Features.Notifications.Tasks
Imports Syncfusion.WinForms.Controls
Imports MimeKit
Imports PELTENOR.UI.WinForms.Infrastructure

Public Class EmailServerOptionsDialog

    Inherits SfForm

    ''' <summary>
    ''' The shared constructor runs once, before the first instance is created, so module
    ''' initialization happens before any form styling is applied.
    ''' </summary>
    Shared Sub New()
        ModuleInitializer.Initialize()
    End Sub

    Public Sub New()
        InitializeComponent()
        ModuleInitializer.SetFormRuntimeStyle(Me)
        ToolTip1.SetToolTip(cbIgnoreCertErrors, "Only select this option if the SMTP server is trusted and using a self-signed certificate.")
    End Sub

    Private Sub EmailServerOptionsDialog_Load() Handles MyBase.Load
        'CONFIGURE TAB PAGES
        tbPages.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        ' Clipping the tab control's region to the page bounds hides the tab headers, so pages
        ' change only through the toolbar buttons. Resize recomputes the region because the
        ' rectangle is taken from the page bounds at that moment.
        tbPages.Region = New System.Drawing.Region(New RectangleF(CSng(tbpageMailServerSettings.Left), CSng(tbpageMailServerSettings.Top), CSng(tbpageMailServerSettings.Width), CSng(tbpageMailServerSettings.Height)))

        txtAddress.Text = AdminViewModel.Instance.Settings.EmailServerOptions.ServerAddress
        txtPort.Text = AdminViewModel.Instance.Settings.EmailServerOptions.Port
        txtUserName.Text = AdminViewModel.Instance.Settings.EmailServerOptions.Username
        txtDefaultFrom.Text = AdminViewModel.Instance.Settings.EmailServerOptions.DefaultFromAddress
        txtPassword.Text = AdminViewModel.Instance.Settings.EmailServerOptions.Password
        cbEnabled.Checked = AdminViewModel.Instance.Settings.EmailServerOptions.Enabled
        cbIgnoreCertErrors.Checked = AdminViewModel.Instance.Settings.EmailServerOptions.IgnoreCertificateErrors
        ' Setting this box fires cbNoCredentials_CheckedChanged. When the stored username is
        ' blank, that handler clears the password loaded a few lines above and disables both
        ' fields, so this assignment must stay last.
        cbNoCredentials.Checked = String.IsNullOrWhiteSpace(AdminViewModel.Instance.Settings.EmailServerOptions.Username)
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnSave_Click() Handles btnSave.Click
        If Not ValidateFields() Then
            Return
        End If
        ' A blank or whitespace-only username means no credentials are used, so any typed password
        ' is dropped rather than stored on its own.
        If String.IsNullOrWhiteSpace(txtUserName.Text) Then
            txtPassword.Text = String.Empty
        End If
        AdminViewModel.Instance.Settings.EmailServerOptions.ServerAddress = txtAddress.Text
        AdminViewModel.Instance.Settings.EmailServerOptions.Username = txtUserName.Text
        AdminViewModel.Instance.Settings.EmailServerOptions.Port = txtPort.Text
        AdminViewModel.Instance.Settings.EmailServerOptions.Password = txtPassword.Text
        AdminViewModel.Instance.Settings.EmailServerOptions.Enabled = cbEnabled.Checked
        AdminViewModel.Instance.Settings.EmailServerOptions.DefaultFromAddress = txtDefaultFrom.Text
        AdminViewModel.Instance.Settings.EmailServerOptions.IgnoreCertificateErrors = cbIgnoreCertErrors.Checked
        AdminViewModel.Instance.Settings.EmailServerOptions.Save()
        MessageBox.Show(My.Resources.Resources.EmailOptionsSaveSuccessful, My.Resources.Resources.EmailOptionsDialogTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Checks every field before reporting. Each failure adds its message plus a blank line, all
    ''' messages appear in one error box, and the function returns False if any were found.
    ''' </summary>
    Private Function ValidateFields() As Boolean
        Dim errors As New System.Text.StringBuilder

        If String.IsNullOrEmpty(txtAddress.Text) Then
            errors.AppendLine(My.Resources.Resources.EmailOptionsValidationServerAddress).AppendLine
        End If
        If String.IsNullOrEmpty(txtPort.Text) Then
            errors.AppendLine(My.Resources.Resources.EmailOptionsValidationPort).AppendLine
        End If
        ' Username and password are required only while the no-credentials box is unchecked.
        If String.IsNullOrEmpty(txtUserName.Text) AndAlso cbNoCredentials.Checked = False Then
            errors.AppendLine(My.Resources.Resources.EmailOptionsValidationUsername).AppendLine
        End If
        If String.IsNullOrEmpty(txtPassword.Text) AndAlso cbNoCredentials.Checked = False Then
            errors.AppendLine(My.Resources.Resources.EmailOptionsValidationPassword).AppendLine
        End If
        Dim t As MailboxAddress = Nothing
        Dim options = New ParserOptions() With {
                .AllowAddressesWithoutDomain = False
            }
        If String.IsNullOrEmpty(txtDefaultFrom.Text) Then
            errors.AppendLine(My.Resources.Resources.EmailOptionsValidationDefaultFromAddress).AppendLine
        ElseIf (Not MailboxAddress.TryParse(options, txtDefaultFrom.Text, t)) Then
            errors.AppendLine(My.Resources.Resources.EmailOptionsValidationEmailAddressFormat).AppendLine
        ElseIf Not MailboxAddress.TryParse(options, t.Address, t) Then
            errors.AppendLine(My.Resources.Resources.EmailOptionsValidationEmailAddressFormat).AppendLine
        End If

        If errors.Length > 0 Then
            MessageBox.Show(String.Format(My.Resources.Resources.EmailOptionsValidationErrorsSummary, errors), My.Resources.Resources.EmailOptionsValidationErrorsTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        Return True
    End Function

    Private Sub tsbEmailServerSettings_Click() Handles tsbEmailServerSettings.Click
        tsbEmailServerSettings.Checked = True
        tsbTestConfiguration.Checked = False
        tbPages.SelectedTab = tbpageMailServerSettings
    End Sub

    Private Sub tsbTestConfiguration_Click() Handles tsbTestConfiguration.Click
        tsbEmailServerSettings.Checked = False
        tsbTestConfiguration.Checked = True
        ' The labels are refreshed before the page is shown, so the test page reflects unsaved and
        ' unvalidated edits.
        InitializeTestConfiguration()
        tbPages.SelectedTab = tbpageTestConfiguration
    End Sub

    Public Sub InitializeTestConfiguration()
        lblTestServerAddress.Text = txtAddress.Text
        lblTestPort.Text = txtPort.Text
        lblTestUserName.Text = txtUserName.Text
        lblTestDefaultFrom.Text = txtDefaultFrom.Text
        lblTestIgnoreCerts.Text = cbIgnoreCertErrors.Checked.ToString()
    End Sub

    Private Sub btnSend_Click() Handles btnSend.Click
        Dim handler As New EmailNotificationChannel
        ' These are the current field values, not the saved settings, and ValidateFields is not
        ' run first. The same text fills both the plain and HTML bodies, and the certificate flag
        ' is passed as the Boolean's string form.
        Dim config = New Dictionary(Of String, String) From
                    {
                        {"ServerAddress", txtAddress.Text},
                        {"Port", txtPort.Text},
                        {"Username", txtUserName.Text},
                        {"Password", txtPassword.Text},
                        {"ToAddress", txtTestTo.Text},
                        {"FromAddress", txtDefaultFrom.Text},
                        {"Subject", txtTestSubject.Text},
                        {"TextBody", txtTestText.Text},
                        {"HtmlBody", txtTestText.Text},
                        {"IgnoreCertificateErrors", cbIgnoreCertErrors.Checked.ToString()}
                    }
        ' Any exception from Send is caught and its message is shown in the error box instead of
        ' propagating.
        Try
            handler.Send(config)
            MessageBox.Show(String.Format(My.Resources.Resources.EmailOptionsTestSuccessful, txtTestTo.Text), My.Resources.Resources.EmailOptionsTestDialogTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(String.Format(My.Resources.Resources.EmailOptionsTestError, ex.Message), My.Resources.Resources.EmailOptionsTestDialogTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub EmailServerOptionsDialog_Resize() Handles MyBase.Resize
        tbPages.Region = New System.Drawing.Region(New RectangleF(CSng(tbpageMailServerSettings.Left), CSng(tbpageMailServerSettings.Top), CSng(tbpageMailServerSettings.Width), CSng(tbpageMailServerSettings.Height)))
    End Sub


    ''' <summary>
    ''' Checking the box clears both fields and disables them. Unchecking only re-enables the fields
    ''' and does not restore the cleared values.
    ''' </summary>
    Private Sub cbNoCredentials_CheckedChanged() Handles cbNoCredentials.CheckedChanged
        If cbNoCredentials.Checked Then
            txtUserName.Text = String.Empty
            txtPassword.Text = String.Empty
            txtUserName.Enabled = False
            txtPassword.Enabled = False
        Else
            txtUserName.Enabled = True
            txtPassword.Enabled = True
        End If
    End Sub

End Class
