' Handles the admin application's lifecycle events around a license, a shared configuration and a
' security database. Startup runs its gates in a fixed order: license connection or registration,
' write access to the shared folder, a database connection check, then admin logon. Any refusal
' clears the license, cancels startup and returns early, so the command line is handled only after
' every gate passes. A second launch hands its command line to the running instance, and shutdown
' clears the license. Unhandled exceptions are logged and shown without ending the application.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms
Imports Lorvilor.QualityWindow.Models
Imports Lorvilor.QualityWindow.SecurityDomain
Imports QW.Logging

Namespace My

Partial Friend Class MyApplication
    Private ReadOnly _ViewModel As AdminViewModel
    Dim ReadOnly _Logger As New QWLogger(GetType(MyApplication))
    ''' <summary>
    ''' Assigned as the shared configuration's ProductName before Load is called during startup.
    ''' </summary>
    Private Const LIC_PRODUCT_NAME As String = "QW6"
    Private Const LIC_PRODUCT_CODE As String = "600"

    ''' <summary>
    ''' Clearing the license here pairs with the connection made at startup. A failure is logged so
    ''' shutdown still completes.
    ''' </summary>
    Private Sub MyApplication_Shutdown(sender As Object, e As EventArgs) Handles Me.Shutdown
        Try
            AdminViewModel.Instance.License = Nothing
        Catch ex As Exception
            _Logger.LogError(ex, "[{name}], Error disconnecting license", ("MyApplication_Shutdown"))
        End Try
    End Sub

    ''' <summary>
    ''' Starts the configuration tool only when GetInstallPath returns a non-empty folder that
    ''' contains the executable. A launch failure is only logged, so the startup refusal that called
    ''' this still ends normally.
    ''' </summary>
    Private Sub OpenSharedConfigTool()
        Dim strInstallPath As String = GetInstallPath()
        If Not String.IsNullOrEmpty(strInstallPath) Then
            If File.Exists(Path.Combine(strInstallPath, "QW6SharedConfig.exe")) Then
                Try
                    Process.Start(Path.Combine(strInstallPath, "QW6SharedConfig.exe"))
                Catch ex As Exception
                    _Logger.LogError(ex, "[{name}], Error starting QW6SharedConfig.exe", ("OpenSharedConfigTool"))
                End Try
            End If
        End If
    End Sub


    Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup

        ' Connect to license
        While Not AdminViewModel.Instance.ConnectLicense()
            ' Each pass that fails to connect shows this warning and then the registration form. A
            ' result of 0 from ShowRegister cancels startup and leaves the loop.
            MessageBox.Show($"Unable to connect to a license. Opening license registration form.{vbCrLf}Please verify license configuration.", "License Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' Show registration
            Dim blnIsRegistered As Integer = AdminViewModel.Instance.License.ShowRegister(-1)
            If blnIsRegistered = 0 Then
                ' Not registered
                MessageBox.Show("We were unable to validate your license. You will have to provide a valid license to run the application.", "License Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                AdminViewModel.Instance.License = Nothing
                e.Cancel = True
                ' Exit the loop
                Exit While
            Else
                ' After any nonzero registration result, a successful connect here downloads the
                ' configuration. The While condition then connects again, and a further failure
                ' repeats the warning and registration.
                If AdminViewModel.Instance.ConnectLicense() Then
                    ' Download the configuration
                    Dim licenseWrapper As New PELTENOR.LegacyCOM.Interop.QWLicense60.LicenseWrapper(AdminViewModel.Instance.License)
                    licenseWrapper.DownloadConfigFromLicenseServer(True)
                End If
            End If
        End While
        ' A refused licence ends the start here: no later step, nor the command line, runs.
        If e.Cancel Then Return

        ' Load shared config
        Dim sharedConfig As QWAppConfig60.SharedConfig = New QWAppConfig60.SharedConfig()
        sharedConfig.ProductName = LIC_PRODUCT_NAME
        With sharedConfig
            .Load()
            _Logger.LogDebug("[{name}], Checking if user has write access to: '{sharedPath}'", ("MyApplication_Startup"), (.SharedPath))
            ' Make sure the user has access to the folder
            If Not HasWriteAccessToFolder(.SharedPath) Then
                _Logger.LogError("[{name}],User does not have write access to the shared path: '{sharedPath}'", ("MyApplication_Startup"), (.SharedPath))
                MessageBox.Show(String.Format(My.Resources.SharedFolderAccessProblem, .SharedPath), My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                AdminViewModel.Instance.License = Nothing
                e.Cancel = True
                OpenSharedConfigTool()
                ModelUtils.SafeReleaseComObject(sharedConfig, NameOf(QWAppConfig60.SharedConfig))
                Return
            End If

            _Logger.LogDebug("[{name}], Ensuring that the database is connected and not read only.", ("MyApplication_Startup"))
            ' The Using block disposes the data service before the logon check runs.
            Using objSecDao As New SecurityDataService
                ' Make sure the database is connected and not read only
                Dim err As String = objSecDao.ValidateConnection
                If Not String.IsNullOrEmpty(err) Then
                    _Logger.LogError("[{name}], Unable to connect to security database. Error: {Error}", ("MyApplication_Startup"), (err))
                    MessageBox.Show(String.Format(My.Resources.SecurityDBProblem, err, .SharedPath), My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    AdminViewModel.Instance.License = Nothing
                    e.Cancel = True
                    OpenSharedConfigTool()
                    ModelUtils.SafeReleaseComObject(sharedConfig, NameOf(QWAppConfig60.SharedConfig))
                    Return
                End If
            End Using

            _Logger.LogDebug("[{name}], Ensuring that the user is logged on if required.", ("MyApplication_Startup"))
            ' Ensure the user is logged in if necessary
            If Not AdminViewModel.Instance.EnsureLoggedOnAsAdminUserIfNeeded() Then
                _Logger.LogDebug("[{name}], User is not logged on as an admin user. Exiting application.", ("MyApplication_Startup"))
                AdminViewModel.Instance.License = Nothing
                e.Cancel = True
                ModelUtils.SafeReleaseComObject(sharedConfig, NameOf(QWAppConfig60.SharedConfig))
                Return
            End If
            ' The COM object is released on the success path before the command line is processed.
            ModelUtils.SafeReleaseComObject(sharedConfig, NameOf(QWAppConfig60.SharedConfig))
        End With

        ProcessCommandLine(e.CommandLine)
    End Sub

    Private Sub MyApplication_StartupNextInstance(sender As Object, e As ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
        ' The second launch's arguments act on the already running instance, and its window is
        ' then brought to the front.
        ProcessCommandLine(e.CommandLine)
        e.BringToForeground = True
    End Sub

    Private Sub MyApplication_UnhandledException(sender As Object, e As ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
        _Logger.LogError(e.Exception, "[{name}], Unhandled exception occurred in application", ("MyApplication_UnhandledException"))
        MessageBox.Show($"Unexpected error occurred: {vbCrLf}{vbCrLf}{e.Exception.Message}", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' Setting this to False keeps the application running after any unhandled exception, once
        ' the message has been shown.
        e.ExitApplication = False
    End Sub

    Private Sub ProcessCommandLine(ByVal params As ReadOnlyCollection(Of String))
        ' Only the first argument is read, and any further ones are ignored. An empty collection
        ' does nothing.
        If params.Count > 0 Then
            ' ToUpper makes the switch case-insensitive, so "/n" also creates a new application.
            If params(0).ToUpper().Equals("/N") Then
                AdminViewModel.Instance.NewApplication()
            Else
                ' Surrounding double quotes are removed, so an argument written as "my file"
                ' becomes my file. A name that does not exist is ignored without any message.
                Dim Filename As String = params(0).Trim(New Char() {""""c})
                If FileExists(Filename) Then
                    AdminViewModel.Instance.OpenApplication(Filename)
                End If
            End If
        End If
    End Sub

End Class

End Namespace
