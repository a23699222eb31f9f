' Application-wide state and commands for the administration program, reached through the lazily
' created singleton `Instance`. It holds the open application view models and the current
' selection, the signed-in security user, and a license object built on first use. It also holds
' cached editor dialogs and lazily built service and settings objects. Most UI commands check a
' role with a Check…Rights method, show an "Access Denied" message if the check fails, and
' otherwise open a dialog through `MainForm` or start an external program. Changes to the user,
' the application list, the current application and the recent-files list are passed on to
' listeners through events. Each change of the current application is also reported to the license
' object with a check-in.
Imports System.Collections.Specialized
Imports Lorvilor.QualityWindow.Domain
Imports Lorvilor.QualityWindow.FileModels

Imports QW.Logging

Imports Lorvilor.QualityWindow.Models.ModelUtils
Imports Lorvilor.QualityWindow.Security

Imports Lorvilor.QualityWindow.SecurityDomain

Imports System.ComponentModel
Imports System.Collections.ObjectModel

Imports Lorvilor.QualityWindow.SecurityModels
Imports PELTENOR.UI.WinForms
Imports PELTENOR.UI.WinForms.Features.AuditLogs
Imports PELTENOR.Shared

''' <summary>
''' Most members reach shared state through `Instance`, not `Me`, so they assume the singleton is
''' the only instance in use.
''' </summary>
Public Class AdminViewModel
    Private ReadOnly _Logger As QWLogger = New QWLogger(GetType(AdminViewModel))

    ''' <summary>
    ''' Changed only through the `CurrentApplication` setter, which moves the `PropertyChanged`
    ''' subscription from the old value to the new one.
    ''' </summary>
    Private _CurrentApplication As ApplicationViewModel
    Private _RulesViewModel As RulesViewModel
    Private _StatisticsViewModel As StatisticsViewModel
    Private _PopupViewModel As PopupViewModel
    Private _UnitsViewModel As UnitsViewModel

    Private _GlobalScriptViewModel As ScriptViewModel

    Private _DirectoryViewModel As DirectoryViewModel

    Private _SettingsViewModel As SettingsViewModel

    ''' <summary>
    ''' Created on first read of `UndoService`.
    ''' </summary>
    Private _undoService As UndoEngine

    Private _DataService As DataService
    Private _SecurityDataService As SecurityDataService
    Private _SecurityDataProvider As SecurityProvider

    ''' <summary>
    ''' Read only through `CurrentUser`, whose getter reloads the user by name on every read.
    ''' </summary>
    Private _CurrentUser As ISecurityUser
    Private _Applications As ObservableCollection(Of ApplicationViewModel)

    'License Code
    Private _license As QWlicense60.License
    ''' <summary>
    ''' Copied into the license object's `ProductName` and `ProductID` when it is first built;
    ''' `ProductID` is also the key passed to `QueryServer`.
    ''' </summary>
    Private Const LIC_PRODUCT_NAME = "QW6"
    Private Const LIC_PRODUCT_CODE = "600"

    ''' <summary>
    ''' These dialog caches are rebuilt by their properties when the cached form has been disposed,
    ''' so a closed editor is replaced by a fresh one on the next use.
    ''' </summary>
    Private _UndoDialog As UndoStackDialog
    Private _StatsForm As StatisticsFileEditorDialog
    Private _UnitsForm As UnitsFileEditorDialog
    Private _ScriptForm As ScriptEditorDialog
    Private _EmailServerForm As EmailServerOptionsDialog

    Private _session As AuthSession

    ''' <summary>
    ''' Set on first read of `Instance`. `TryGetInstance` returns it without creating it, for
    ''' callers that must not force construction.
    ''' </summary>
    Private Shared _Instance As AdminViewModel

    Friend Shared Function TryGetInstance() As AdminViewModel
        Return _Instance
    End Function

    ''' <summary>
    ''' Creates the single instance on first access and returns the same object afterwards.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As AdminViewModel
        Get
            If _Instance Is Nothing Then _
            _Instance = New AdminViewModel()
            Return _Instance
        End Get
    End Property

    ''' <summary>
    ''' The getter builds and configures the license object on first read, so every other member
    ''' that touches `License` may trigger its creation.
    ''' </summary>
    Public Property [License]() As QWlicense60.License
        Get
            If (_license Is Nothing) Then
                Me._license = New QWlicense60.License() With {
                    .ProductName = LIC_PRODUCT_NAME,
                    .ProductID = LIC_PRODUCT_CODE,
                    .DemoDays = 30,
                    .Interval = 60,
                    .Timeout = 5000
                }
                Dim majorPatchReleaseBuild = String.Format("{0}.{1}.{2}",
                                                           My.Application.Info.Version.Major,
                                                           My.Application.Info.Version.Minor,
                                                           My.Application.Info.Version.Revision)
                _license.ClientName = My.Application.Info.AssemblyName &
                    String.Format(" ({0})", majorPatchReleaseBuild)
            End If
            Return _license
        End Get
        Set
            ' Only an assignment of Nothing does anything. The setter disconnects the live object
            ' if needed, disposes it, releases the COM wrapper and clears the field, so the next
            ' read builds a fresh license. Assigning a non-null value has no effect.
            If value Is Nothing Then
                If _license Is Nothing = False Then
                    If (_license.Connected) Then
                        Me._license.Disconnect()
                    End If

                    Me._license.Dispose()
                    SafeReleaseComObject(_license)
                End If

                _license = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns True at once when already connected. Otherwise it points the license at the license
    ''' file in the program directory, connects, and reports the resulting connection state rather
    ''' than assuming success.
    ''' </summary>
    Public Function ConnectLicense() As Boolean
        If License.Connected Then
            Return True
        End If

        Dim licFilename As String = PathCombine(My.Application.Info.DirectoryPath, "QW6.LIC")

        License.CheckForLicenseFile(licFilename)
        License.Connect()

        Return License.Connected
    End Function

    Public Sub ShowAppPropertiesDialog()

        If Instance.CurrentApplication IsNot Nothing Then
            MainForm.ShowDialogSafe(Function() New ApplicationPropertiesDialog())
        End If
    End Sub

    Public Sub ShowQueryServerDialog()
        If Not CheckToolsAndUtilitiesManagerRights() Then
            MessageBox.Show("You do not have the necessary security permissions to query license server.",
                                "Access Denied",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error,
                                MessageBoxDefaultButton.Button1)
            Return
        End If

        Dim parent = GetOwnerForm()

        Try
            ' `ShowQueryDialog` is reached through the `_License` interface type. The owner window
            ' handle is passed as a 32-bit integer.
            CType(License, QWlicense60._License).ShowQueryDialog(parent.Handle.ToInt32)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the license server about this product's ID and returns the reply converted to a string.
    ''' </summary>
    Public Function GetLicenseServerData() As String
        Return CStr(License.QueryServer(License.ProductID))
    End Function

    Public ReadOnly Property UndoService() As UndoEngine
        Get
            If _undoService Is Nothing Then
                _undoService = New UndoEngine()
            End If

            Return _undoService
        End Get
    End Property

    ''' <summary>
    ''' Returns the first open `MainForm2` as the owner for dialogs. If none is open, it falls back
    ''' to a `DesktopWindow` so callers always get a handle.
    ''' </summary>
    Private Function GetOwnerForm() As IWin32Window
        For Each form As Form In My.Application.OpenForms
            If TypeOf form Is MainForm2 Then
                Return form
            End If
        Next
        Return New DesktopWindow()
    End Function

    Public Sub CloseAllWindows()
        ' The open forms are copied to a list first, because closing a form changes `OpenForms`
        ' while it is being enumerated.
        Dim forms = My.Application.OpenForms.OfType(Of Form)().ToList()
        For Each form In forms
            If form IsNot My.Forms.MainForm2 Then form.Close()
        Next
    End Sub

    Public Sub ArchiveApplication(source As String, destination As String)
        DataService.BackupApplication(source, destination)
    End Sub

    Public Sub RestoreApplication(source As String, destination As String)
        DataService.RestoreApplication(source, destination)
    End Sub

    Public Sub NewApplication()
        If Not CheckAppAdminRights() Then
            MessageBox.Show("You do not have the necessary security permissions to manage Applications.",
                                "Access Denied",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error,
                                MessageBoxDefaultButton.Button1)
            Return
        End If

        Dim newAppVM As ApplicationViewModel
        Using dlg = New Features.Applications.Dialogs.AddApplicationDialog()
            ' A new application is created and added only when the dialog closes with OK.
            ' `AddApplication` also makes it the current application.
            If MainForm.ShowDialogSafe(dlg) = System.Windows.Forms.DialogResult.OK Then
                newAppVM = ApplicationViewModel.CreateNew(dlg.ApplicationFileName, dlg.ApplicationTitle)
                AddApplication(newAppVM)
            End If
        End Using
    End Sub

    Public Sub OpenApplication()
        Dim parent = GetOwnerForm()

        If Not CheckAppAdminRights() Then
            MessageBox.Show("You do not have the necessary security permissions to manage Applications.",
                                "Access Denied",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error,
                                MessageBoxDefaultButton.Button1)
            Return
        End If

        ' The third argument allows several files to be chosen. They come back joined by '|', so
        ' "a|b" loads two applications, one after the other.
        Dim filenames = GetOpenFileName(parent, "", True)

        If Not String.IsNullOrEmpty(filenames) Then
            For Each filename In filenames.Split("|"c)
                LoadApplication(filename)
            Next
        End If
    End Sub

    Public Sub OpenApplication(fileName As String)
        If Not CheckAppAdminRights() Then
            MessageBox.Show("You do not have the necessary security permissions to manage Applications.",
                                "Access Denied",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error,
                                MessageBoxDefaultButton.Button1)
            Return
        End If

        ' A null, empty or missing path is ignored silently after the rights check passes.
        If (Not String.IsNullOrEmpty(fileName)) Then
            If FileExists(fileName) Then
                LoadApplication(fileName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' If the file is already open (the path matched without regard to case), that view model is
    ''' only made current. A new load adds it, records its folder as the last directory, and raises
    ''' `LoadApplicationComplete`; that event is not raised for an already open file.
    ''' </summary>
    Public Sub LoadApplication([filename] As String)
        Dim viewModel = GetAppViewModelFromFilename(filename)
        If viewModel Is Nothing Then
            viewModel = LoadApplicationViewModel([filename])
            AddApplication(viewModel)

            Settings.LastDirectory = GetDirectoryNameOrRoot(filename)

            OnLoadApplicatonComplete()
        Else
            CurrentApplication = viewModel
        End If
    End Sub

    ''' <summary>
    ''' The view model is opened before it is added anywhere, so if `Open` throws, nothing is added.
    ''' `UserName` is empty when nobody is logged in.
    ''' </summary>
    Public Function LoadApplicationViewModel([filename] As String) As ApplicationViewModel
        Dim viewModel = New ApplicationViewModel()

        viewModel.Open([filename])

        If CurrentUser Is Nothing Then
            viewModel.UserName = ""
        Else
            viewModel.UserName = CurrentUser.UserName
        End If

        Return viewModel
    End Function

    ''' <summary>
    ''' The entry is removed from the recent-files list and listeners are notified even when the
    ''' file no longer exists on disk.
    ''' </summary>
    Public Sub DeleteApplication(fileName As String)
        If System.IO.File.Exists(fileName) = True Then
            DataService.DeleteApplication(fileName)
        End If

        Settings.RemoveRecentFile(fileName)

        RaiseRecentFilesListChanged()
    End Sub

    ''' <summary>
    ''' Pending changes are rejected and the lock released before removal. Removal raises
    ''' `ApplicationsChanged` first, and the current application is cleared only afterwards.
    ''' </summary>
    Public Sub CloseApplication(fileName As String)
        Dim appViewModel = GetAppViewModelFromFilename(fileName)
        If appViewModel IsNot Nothing Then
            appViewModel.RejectChanges()
            appViewModel.UnLock()

            Applications.Remove(appViewModel)
            If appViewModel Is CurrentApplication Then CurrentApplication = Nothing
        End If
    End Sub

    ''' <summary>
    ''' A plain ordinal, case-insensitive string match: "C:\A.x" matches "c:\a.X", but a relative
    ''' path and its absolute form do not match.
    ''' </summary>
    Public Function GetAppViewModelFromFilename([filename] As [String]) As ApplicationViewModel
        For Each appViewModel In Applications
            If [String].Equals(appViewModel.FileName, [filename], StringComparison.OrdinalIgnoreCase) Then Return appViewModel
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Delegates to `ShowFilePack`, which blocks until the external pack process exits.
    ''' </summary>
    Public Sub PackApplication(srcFileName As String, destFileName As String)
        ShowFilePack(srcFileName, destFileName)
    End Sub

    ''' <summary>
    ''' An entry already in the collection is neither added again nor made current.
    ''' </summary>
    Public Sub AddApplication(viewModel As ApplicationViewModel)
        If Not Applications.Contains(viewModel) Then
            Applications.Add(viewModel)
            CurrentApplication = viewModel
        End If
    End Sub

    ''' <summary>
    ''' The index is taken before removal. If the removed item was current, the selection is
    ''' cleared. Otherwise the item that moved into that index becomes current: with [A, B, C] and A
    ''' current, removing B makes C current. Removing the last item leaves the selection unchanged.
    ''' </summary>
    Public Sub RemoveApplication(viewModel As ApplicationViewModel)
        If Applications.Contains(viewModel) Then
            Dim index As Integer = Applications.IndexOf(viewModel)
            Applications.Remove(viewModel)

            If viewModel Is CurrentApplication Then
                CurrentApplication = Nothing
            Else
                If index < Applications.Count Then
                    CurrentApplication = Applications(index)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each given path is wrapped in quotes. Source "a b.x" and destination "c.x" give `"a b.x"
    ''' "c.x"`. With only a destination, the leading space is trimmed.
    ''' </summary>
    Public Sub ShowFilePack(Optional srcFile As String = "", Optional destFile As String = "")
        Dim packFilePath = IO.Path.Combine(Settings.InstallPath, "QW6FilePack.exe")
        Dim args As String = ""

        If Not String.IsNullOrEmpty(srcFile) Then args &= """" & srcFile & """"
        If Not String.IsNullOrEmpty(destFile) Then args &= " """ & destFile & """"

        If (IO.File.Exists(packFilePath)) Then
            ' `WaitForExit` blocks the calling thread until the pack tool finishes.
            Process.Start(packFilePath, args.Trim()).WaitForExit()
        Else
            MessageBox.Show("'" + packFilePath + "' not found.")
        End If
    End Sub

    Public Sub ShowSaveAsDialog()
        Using dlg As SaveApplicationAsDialog = New SaveApplicationAsDialog(False)
            dlg.ShowDialog()
        End Using
    End Sub

    Public Sub ShowPackageDialog()
        Using dlg As PackApplicationDialog = New PackApplicationDialog()
            dlg.ShowDialog()
        End Using
    End Sub

    Public Sub ShowCloneDialog()
        Using dlg As CloneApplicationDialog = New CloneApplicationDialog()
            dlg.ShowDialog()
        End Using
    End Sub

    Public Sub ShowClonePopupDialog()
        Using dlg As ClonePopupDialog = New ClonePopupDialog()
            dlg.ShowDialog(MainForm)
        End Using
    End Sub

    Public Sub ShowDirectoryEditor()
        If Not CheckConfigurationManagerRights() Then
            MessageBox.Show("You do not have the necessary security permissions to manage Directory Files.",
                                "Access Denied",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error,
                                MessageBoxDefaultButton.Button1)
            Return
        End If

        MainForm.ShowDialogSafe(Function() New DirectoryEditorDialog())
    End Sub

    Public Sub ShowRulesEditor()
        If Not CheckConfigurationManagerRights() Then
            MessageBox.Show("You do not have the necessary security permissions to manage Rules.",
                                "Access Denied",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error,
                                MessageBoxDefaultButton.Button1)
            Return
        End If

        MainForm.ShowDialogSafe(Function() New RulesFileEditorDialog())
    End Sub

    Public Sub ShowSecurityEditor()
        ' Calls from a non-UI thread are re-dispatched onto the main form's thread, and the
        ' original call returns at once.
        If Me.MainForm IsNot Nothing AndAlso Me.MainForm.InvokeRequired Then
            Me.MainForm.Invoke(New MethodInvoker(AddressOf ShowSecurityEditor))
            Return
        End If

        Dim requireLogOut = False
        Try
            Using dlg As New SecurityEditorDialog
                If Me.MainForm IsNot Nothing Then
                    DirectCast(dlg, Form).ShowDialog(Me.MainForm)
                Else
                    DirectCast(dlg, Form).ShowDialog()
                End If

                ' The logout flag is read while the dialog still exists. The logout itself happens
                ' after the `Using` block has disposed the dialog.
                requireLogOut = dlg.RequireLogoutOnClose
            End Using

            If requireLogOut Then
                LogoutCurrentUser()
            End If
        Catch ex As Exception
            _Logger.LogError(ex,
                             "[{name}], Unexpected error showing security editor",
                             NameOf(ShowSecurityEditor))
        End Try
    End Sub

    ''' <summary>
    ''' Prefers the main form's own logout, so the form can update itself. Falls back to clearing
    ''' the user directly when the main form is not a `MainForm2`.
    ''' </summary>
    Private Sub LogoutCurrentUser()
        Dim mf2 = TryCast(Instance.MainForm, MainForm2)
        If mf2 IsNot Nothing Then
            mf2.LogoutCurrentUser()
        Else
            Instance.Logout()
        End If
    End Sub

    Public Sub ShowUnitsEditor()
        If Not CheckConfigurationManagerRights() Then
            MessageBox.Show("You do not have the necessary security permissions to manage Units.",
                                "Access Denied",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error,
                                MessageBoxDefaultButton.Button1)
            Return
        End If
        ' `UnitsForm` returns the cached dialog, or a new one when the old one was disposed, so
        ' unsaved state in an undisposed dialog carries over between openings.
        MainForm.ShowDialogSafe(UnitsForm)
    End Sub

    Public Sub ShowEmailServerEditor()
        If Not CheckConfigurationManagerRights() Then
            MessageBox.Show("You do not have the necessary security permissions to manage Units.",
                                "Access Denied",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error,
                                MessageBoxDefaultButton.Button1)
            Return
        End If

        MainForm.ShowDialogSafe(EmailServerForm)
    End Sub

    Public Sub ShowStatsEditor()
        If Not CheckConfigurationManagerRights() Then
            MessageBox.Show("You do not have the necessary security permissions to manage Statistics.",
                                "Access Denied",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error,
                                MessageBoxDefaultButton.Button1)
            Return
        End If

        MainForm.ShowDialogSafe(StatsForm)
    End Sub

    Public Sub ShowPopupEditor()
        If Not CheckAppAdminRights() Then
            MessageBox.Show("You do not have the necessary security permissions to manage Popups.",
                                "Access Denied",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error,
                                MessageBoxDefaultButton.Button1)
            Return
        End If

        ' Starts the popup editor as a separate process and does not wait for it.
        Process.Start(System.IO.Path.Combine(Settings.InstallPath, "QW6PopupEditor.exe"))
    End Sub

    Public Sub ShowScriptEditor()
        ' The script dialog is shared with the global-script editor, so `FileName` is reset to
        ' empty to avoid reopening the global script file.
        ScriptForm.FileName = ""
        MainForm.ShowDialogSafe(ScriptForm)
    End Sub

    Public Sub ShowGlobalScriptEditor()
        If Not CheckConfigurationManagerRights() Then
            MessageBox.Show("You do not have the necessary security permissions to manage Scripts.",
                                "Access Denied",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error,
                                MessageBoxDefaultButton.Button1)
            Return
        End If

        ' Points the shared script dialog at the global script file taken from settings at the
        ' time of the call.
        ScriptForm.FileName = Settings.GlobalScriptFile
        MainForm.ShowDialogSafe(ScriptForm)
    End Sub

    Public Sub ShowUndoDialog(datasource As UndoEngine)
        ' Binds the given undo engine into the cached undo dialog, which the `UndoDialog` property
        ' creates on first use.
        UndoDialog.DataBind(datasource)
        UndoDialog.Visible = True

        If Not UndoDialog.Visible Then
            MainForm.ShowFormSafe(UndoDialog)
        End If
    End Sub

    Public Sub ShowCBAFileEditor()
        MainForm.ShowDialogSafe(Function() New CBAFileEditorDialog())
    End Sub

    Public Sub ShowArchiveDialog()
        MainForm.ShowDialogSafe(Function() New BackupApplicationDialog() With {.SourceFileName = ""})
    End Sub

    Public Sub ShowArchiveDialog(filename As String)
        MainForm.ShowDialogSafe(Function() New BackupApplicationDialog() With {.SourceFileName = filename})
    End Sub

    Public Sub ShowAuditLogsDialog(
            Optional applicationFilePath As String = Nothing,
            Optional auditLogTypeFilter As AuditLogTypeFilter = Nothing)

        ' No owner window is passed. The factory lambda builds the viewer with the given file path
        ' and filter only when the form is shown.
        WinFormExtensions.ShowFormSafe(
             Nothing,
             Function()
                 Return New AuditLogsViewer(applicationFilePath, auditLogTypeFilter)
             End Function)
    End Sub

    Public Sub ShowRestoreDialog()
        If Not CheckToolsAndUtilitiesManagerRights() Then
            MessageBox.Show("You do not have the necessary security permissions to do restores.",
                                "Access Denied",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error,
                                MessageBoxDefaultButton.Button1)
            Return
        End If

        MainForm.ShowDialogSafe(Function() New RestoreApplicationDialog())
    End Sub

    Public Sub ShowUtil()
        Dim utilPath = GetInstallPath()
        ' Returns silently when no install path is found.
        If String.IsNullOrEmpty(utilPath) Then Return
        Process.Start(IO.Path.Combine(utilPath, "QW6Utilities.exe"))
    End Sub

    Public Sub ShowHelp(topic As String)
        Process.Start("https://vendor.example/tutorials/maintain-applications/")
    End Sub

    Public Sub EmailLorvilorSupport()
        StartProcess("mailto:support@vendor.example?subject=QW%206%20Support", "", "", "Open")
    End Sub

    Public Sub ShowQWVersion()
        Dim filePath As String = System.IO.Path.Combine(Settings.InstallPath, "QWVersion.exe")
        Try
            ' The program is started only if it exists. Launch failures are shown as a message box
            ' rather than thrown.
            If (FileExists(filePath)) Then
                Process.Start(filePath)
            End If
        Catch ex As Exception
            MessageBox.Show([ex].Message)
        End Try
    End Sub

    ''' <summary>
    ''' Must be assigned by the host before any command that calls `ShowDialogSafe` or
    ''' `ShowFormSafe` through it.
    ''' </summary>
    Public Property MainForm As Form
    Private ReadOnly Property EmailServerForm As Form
        Get
            If _EmailServerForm IsNot Nothing AndAlso _EmailServerForm.IsDisposed Then
                _EmailServerForm = Nothing
            End If

            If _EmailServerForm Is Nothing Then
                _EmailServerForm = New EmailServerOptionsDialog()
            End If

            Return _EmailServerForm
        End Get
    End Property

    Private ReadOnly Property UnitsForm As Form
        Get
            If _UnitsForm IsNot Nothing AndAlso _UnitsForm.IsDisposed Then
                _UnitsForm = Nothing
            End If

            If _UnitsForm Is Nothing Then
                _UnitsForm = New UnitsFileEditorDialog()
            End If

            Return _UnitsForm
        End Get
    End Property

    Private ReadOnly Property StatsForm As Form
        Get
            If _StatsForm IsNot Nothing AndAlso _StatsForm.IsDisposed Then
                _StatsForm = Nothing
            End If

            If _StatsForm Is Nothing Then
                _StatsForm = New StatisticsFileEditorDialog()
            End If

            Return _StatsForm
        End Get
    End Property

    ''' <summary>
    ''' Typed as `ScriptEditorDialog`, unlike the other cached forms, so callers can set `FileName`
    ''' before showing it.
    ''' </summary>
    Private ReadOnly Property ScriptForm As ScriptEditorDialog
        Get
            If _ScriptForm IsNot Nothing AndAlso _ScriptForm.IsDisposed Then
                _ScriptForm = Nothing
            End If

            If _ScriptForm Is Nothing Then
                _ScriptForm = New ScriptEditorDialog()
            End If

            Return _ScriptForm
        End Get
    End Property

    ''' <summary>
    ''' Drops the cached reference without disposing it, so the next read of `ScriptForm` builds a
    ''' new dialog.
    ''' </summary>
    Public Sub ClearScriptForm()
        _ScriptForm = Nothing
    End Sub

    ''' <summary>
    ''' The dialog is created as a non-top-level form docked to fill, so it can be hosted inside
    ''' another control. `Show` is called once at creation.
    ''' </summary>
    Public ReadOnly Property UndoDialog As UndoStackDialog
        Get
            If _UndoDialog IsNot Nothing AndAlso _UndoDialog.IsDisposed Then
                _UndoDialog = Nothing
            End If

            If _UndoDialog Is Nothing Then
                _UndoDialog = New UndoStackDialog() With {.TopLevel = False, .Dock = DockStyle.Fill, .Visible = False}
                _UndoDialog.Show()
            End If

            Return _UndoDialog
        End Get
    End Property

    ''' <summary>
    ''' Unlike `UndoDialog`, this never creates the dialog; it returns Nothing when none exists or
    ''' it has been disposed.
    ''' </summary>
    Friend Function TryGetUndoDialog() As UndoStackDialog
        If _UndoDialog Is Nothing OrElse _UndoDialog.IsDisposed Then Return Nothing
        Return _UndoDialog
    End Function

    ''' <summary>
    ''' The collection-changed handler is attached once, when the collection is created, so every
    ''' later add and remove is forwarded as `ApplicationsChanged`.
    ''' </summary>
    Public ReadOnly Property Applications() As ObservableCollection(Of ApplicationViewModel)
        Get
            If (Me._Applications Is Nothing) Then
                Me._Applications = New ObservableCollection(Of ApplicationViewModel)
                AddHandler Me._Applications.CollectionChanged, AddressOf OnApplicationsChanged

            End If

            Return Me._Applications
        End Get
    End Property

    Public Property CurrentApplication() As ApplicationViewModel
        Get
            Return _CurrentApplication
        End Get
        Set(value As ApplicationViewModel)
            If _CurrentApplication IsNot Nothing Then
                RemoveHandler _CurrentApplication.PropertyChanged, AddressOf OnCurrentApplicationPropertyChanged
            End If

            _CurrentApplication = value
            If _CurrentApplication IsNot Nothing Then
                AddHandler _CurrentApplication.PropertyChanged, AddressOf OnCurrentApplicationPropertyChanged
            End If

            OnCurrentApplicationChanged()
        End Set
    End Property

    Public ReadOnly Property DataService() As DataService
        Get
            If _DataService Is Nothing Then
                _DataService = New DataService()
            End If
            Return _DataService
        End Get
    End Property

    Public ReadOnly Property SecurityDataProvider() As SecurityProvider
        Get
            If _SecurityDataProvider Is Nothing Then
                _SecurityDataProvider = New SecurityProvider()
            End If
            Return _SecurityDataProvider
        End Get
    End Property

    ''' <summary>
    ''' The global script file name is captured once at creation, so later changes to the setting do
    ''' not reach this view model.
    ''' </summary>
    Public ReadOnly Property GlobalScript() As ScriptViewModel
        Get
            If _GlobalScriptViewModel Is Nothing Then
                _GlobalScriptViewModel = New ScriptViewModel()
                _GlobalScriptViewModel.FileName = Settings.GlobalScriptFile
            End If

            Return _GlobalScriptViewModel
        End Get
    End Property

    Public ReadOnly Property Settings() As SettingsViewModel
        Get
            If _SettingsViewModel Is Nothing Then
                _SettingsViewModel = New SettingsViewModel()
            End If
            Return _SettingsViewModel
        End Get
    End Property

    ''' <summary>
    ''' The only view model here that loads its data as it is created. The others are built empty on
    ''' first access.
    ''' </summary>
    Public ReadOnly Property Rules() As RulesViewModel
        Get
            If _RulesViewModel Is Nothing Then
                _RulesViewModel = New RulesViewModel()
                _RulesViewModel.Load()
            End If

            Return _RulesViewModel
        End Get
    End Property

    Public ReadOnly Property Stats() As StatisticsViewModel
        Get
            If _StatisticsViewModel Is Nothing Then
                _StatisticsViewModel = New StatisticsViewModel()
            End If

            Return _StatisticsViewModel
        End Get
    End Property

    Public ReadOnly Property Units() As UnitsViewModel
        Get
            If _UnitsViewModel Is Nothing Then
                _UnitsViewModel = New UnitsViewModel()
            End If

            Return _UnitsViewModel
        End Get
    End Property


    ''' <summary>
    ''' The first pass skips the prompt and tries a standard login. After each failure the user
    ''' chooses Yes for recovery login, No for another standard login, or Cancel to return False.
    ''' Any exception is logged, shown, and gives False.
    ''' </summary>
    Public Function EnsureLoggedOnAsAdminUserIfNeeded() As Boolean
        Dim authenticated = False
        Dim isRecovery = False
        Dim forceLogin = True

        Try
            If Instance.CheckAdminRights Then Return True

            Do
                If Not forceLogin Then
                    Select Case MessageBox.Show("Administrator role is required. Would you like to try the Recovery Login?",
                                                "Permission Denied",
                                                MessageBoxButtons.YesNoCancel,
                                                MessageBoxIcon.Question)

                        Case DialogResult.Yes
                            isRecovery = True

                        Case DialogResult.No
                            isRecovery = False

                        Case DialogResult.Cancel
                            authenticated = False
                            Exit Do
                    End Select
                End If

                ' Each attempt starts from a logged-out state.
                Instance.Logout()

                If isRecovery Then
                    ' A recovery login counts as success whenever the dialog returns a user; admin
                    ' rights are not checked again.
                    authenticated = Instance.RecoveryLogin
                Else
                    Instance.Login()
                    authenticated = Instance.CheckAdminRights
                End If

                forceLogin = False
            Loop Until authenticated

            Return authenticated
        Catch ex As Exception
            _Logger.LogError(ex,
                             "[{name}], Unexpected error checking admin role requirement",
                             NameOf(EnsureLoggedOnAsAdminUserIfNeeded))

            MessageBox.Show("An unexpected error occurred while checking whether an administrator role is required" &
                            " to access the Administration program." &
                            vbNewLine &
                            vbNewLine &
                            ex.Message &
                            vbNewLine &
                            vbNewLine &
                            "Please try again later. If the problem persists, contact your support.",
                            "Unexpected Error",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' All the Check…Rights methods follow one rule: when no user holds the role, everyone passes,
    ''' even with nobody logged in. Once any user holds it, only a logged-in user with that role
    ''' passes.
    ''' </summary>
    Public Function CheckAdminRights() As Boolean
        If Not SecurityDataProvider.HasAdminUsers() Then Return True
        If CurrentUser Is Nothing Then Return False
        Return CurrentUser.IsAdmin
    End Function

    Public Function CheckSecurityAdminRights() As Boolean
        If Not SecurityDataProvider.HasSecurityUsers() Then Return True
        If CurrentUser Is Nothing Then Return False
        Return CurrentUser.IsSecurityAdmin
    End Function

    Public Function CheckAppAdminRights() As Boolean
        If Not SecurityDataProvider.HasAppManagerUsers() Then Return True
        If CurrentUser Is Nothing Then Return False

        Return CurrentUser.IsAppManager
    End Function

    Public Function CheckToolsAndUtilitiesManagerRights() As Boolean
        If Not SecurityDataProvider.HasToolsAndUtilitiesManagerUsers() Then Return True
        If CurrentUser Is Nothing Then Return False

        Return CurrentUser.IsToolsAndUtilitiesManager
    End Function

    Public Function CheckConfigurationManagerRights() As Boolean
        If Not SecurityDataProvider.HasConfigurationManagerUsers() Then Return True
        If CurrentUser Is Nothing Then Return False

        Return CurrentUser.IsConfigurationManager
    End Function

    Public Function CheckSpecManagerRights() As Boolean
        If Not SecurityDataProvider.HasSpecManagerUsers() Then Return True
        If CurrentUser Is Nothing Then Return False

        Return CurrentUser.IsSpecManager
    End Function

    ''' <summary>
    ''' The prompt asks specifically for an administrator account only when admin users exist.
    ''' Errors are logged and shown, and the method returns False.
    ''' </summary>
    Public Function Login() As Boolean
        Try
            Dim title As String = "Authentication Required"
            Dim caption As String = "Please enter your username and password."

            If SecurityDataProvider.HasAdminUsers Then
                title = "Administrator login"
                caption = "Please provide a user name and password for an account that has the administrator role."
            End If

            Return Login(title, caption)
        Catch ex As Exception
            _Logger.LogError(ex,
                             "[{name}], Unexpected error during login",
                             NameOf(Login))

            MessageBox.Show("An unexpected error occurred while trying to logon." &
                            vbNewLine &
                            vbNewLine &
                            ex.Message &
                            vbNewLine &
                            vbNewLine &
                            "Please try again later. If the problem persists, contact your support.",
                            "Unexpected Error",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    Private Function Login(title As String, caption As String) As Boolean
        Dim securityuser As ISecurityUser
        Dim parent = GetOwnerForm()

        'standard login
        securityuser = SecurityDataProvider.ShowAuthDialog(parent.Handle,
                                                           title,
                                                           caption)
        ' On success the old user is logged out first, so listeners see `CurrentUserChanged`
        ' twice: once for Nothing and once for the new user. A cancelled dialog leaves the
        ' existing user signed in.
        If securityuser Is Nothing = False Then
            Logout()

            CurrentUser = securityuser
            Return True
        End If

        Return False
    End Function

    Public Function RecoveryLogin() As Boolean
        Return RecoveryLogin("Authentication Required", " Please enter a Windows username and password that belongs " & _
            "to the Administrators group.")
    End Function

    Private Function RecoveryLogin(title As String, caption As String) As Boolean
        'recovery login
        Dim parent = GetOwnerForm()
        ' Unlike the standard login, the user is logged out before the dialog, so a cancelled
        ' recovery login leaves nobody signed in.
        Logout()    'logout current user

        Dim securityuser As ISecurityUser = SecurityDataProvider.ShowRecoveryDialog(parent.Handle, title, caption)
        If securityuser Is Nothing = False Then
            CurrentUser = securityuser
        End If

        Return securityuser IsNot Nothing
    End Function

    Public Function ChangePassword(ownerHwnd As IWin32Window) As Boolean
        ' `CurrentUser` is read without a null check, so a user must be logged in first.
        Return SecurityDataProvider.ShowChangePasswordDialog(ownerHwnd.Handle, CurrentUser.UserName)
    End Function

    Public Function ShowUserProfileDialog(ownerHwnd As IWin32Window) As Boolean
        ' Returns False without showing anything when nobody is logged in.
        If CurrentUser Is Nothing Then Return False
        Return SecurityDataProvider.ShowUserProfileDialog(ownerHwnd.Handle, CurrentUser.UserName)
    End Function

    Public Sub Logout()
        CurrentUser = Nothing
    End Sub

    ''' <summary>
    ''' Recovery users are returned as stored. Any other user is fetched again from the security
    ''' provider by user name on every read, so role checks use up-to-date role data.
    ''' </summary>
    Public Property CurrentUser() As ISecurityUser
        Get
            If _CurrentUser Is Nothing Then
                Return _CurrentUser
            ElseIf _CurrentUser.IsRecovery Then
                Return _CurrentUser
            End If

            '-- need to refresh the user based on the current timestamp
            _CurrentUser = SecurityDataProvider.GetUserByName(_CurrentUser.UserName)
            Return _CurrentUser
        End Get
        Set(value As ISecurityUser)
            ' Clearing an already empty user raises no event. Any other assignment, including the
            ' same user again, raises `CurrentUserChanged`.
            If _CurrentUser Is Nothing AndAlso value Is Nothing Then Return

            _CurrentUser = value
            OnCurrentUserChanged()
        End Set
    End Property

    Public Function GetHelpFileUri(helpContextID As String) As System.Uri
        ' Builds a URI for a page under the program's HelpFiles folder. The context ID "Rules"
        ' gives <program dir>\HelpFiles\Rules.html.
        Return New Uri(IO.Path.Combine(My.Application.Info.DirectoryPath, "HelpFiles", helpContextID & ".html"))
    End Function

    Public Function FindPopupsInDirectory(path As String) As String()
        ' Searches only the given folder, not its subfolders.
        Return IO.Directory.GetFiles(path, "*.QPT", IO.SearchOption.TopDirectoryOnly)
    End Function

    ''' <summary>
    ''' Each event is raised through the `On…` or `Raise…` helper below. The collection and property
    ''' events pass the original sender, and the others pass this instance.
    ''' </summary>
    Public Event CurrentUserChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event CurrentApplicationPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
    Public Event ApplicationsChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
    Public Event CurrentApplicationChanged(ByVal sender As Object, e As EventArgs)
    Public Event LoadApplicationComplete(ByVal sender As Object, ByVal e As EventArgs)
    Public Event RecentFilesListChanged(sender As Object, e As EventArgs)

    Public Sub RaiseRecentFilesListChanged()
        RaiseEvent RecentFilesListChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub OnCurrentApplicationPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        RaiseEvent CurrentApplicationPropertyChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Listeners are notified first. Then the license's client data is set to the current file
    ''' name, or to empty when nothing is selected, and checked in, so every selection change
    ''' reaches the license object.
    ''' </summary>
    Private Sub OnCurrentApplicationChanged()
        RaiseEvent CurrentApplicationChanged(Me, EventArgs.Empty)

        If Me.CurrentApplication IsNot Nothing Then
            Me.License.ClientData = Me.CurrentApplication.FileName
        Else
            Me.License.ClientData = ""
        End If
        Me.License.CheckIn()
    End Sub

    Private Sub OnApplicationsChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
        RaiseEvent ApplicationsChanged(sender, e)
    End Sub

    Private Sub OnLoadApplicatonComplete()
        RaiseEvent LoadApplicationComplete(Me, EventArgs.Empty)
    End Sub

    Private Sub OnCurrentUserChanged()
        RaiseEvent CurrentUserChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Passes the file and view name straight to the data service.
    ''' </summary>
    Public Sub TruncateApplication(filename As String, viewname As String)
        DataService.TruncateApplication(filename, viewname)
    End Sub

End Class
