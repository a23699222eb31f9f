' Builds the admin start page as a grouped tile list whose entries depend on the current user's
' rights, and connects each tile to the action it runs. RefreshMenu clears and rebuilds the tiles,
' using rights checks on AdminViewModel.Instance, and AddListViewItem stores each tile's handler
' on a ListViewItemEx. Activation, or the context menu's Open entry, can then call that handler
' directly without switching on the item key. Each action either forwards to
' AdminViewModel.Instance to show an editor or dialog, or launches a separate executable from the
' install folder through StartProcess. Right-click shows a shared context menu whose Remove entry
' applies to items named with an "RF" prefix and deletes that path from the recent-files settings.
Imports PELTENOR.UI.WinForms
Imports PELTENOR.UI.WinForms.Components

Public Class BeginView


    ''' <summary>
    ''' ListViewItem that also carries the handler to run when the tile is activated and the context
    ''' menu to show on right-click; AddListViewItem sets both once, and the activation and mouse
    ''' handlers cast items back to this type to read them.
    ''' </summary>
    Private Class ListViewItemEx
        Inherits ListViewItem


        Private _contextMenu As ContextMenuStrip
        Private _clickHandler As EventHandler

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Read by BeginItemsListView_MouseClick; a tile whose menu is Nothing gets no context menu
        ''' on right-click.
        ''' </summary>
        Public Property ContextMenu As ContextMenuStrip
            Get
                Return _contextMenu
            End Get
            Set(ByVal value As ContextMenuStrip)
                _contextMenu = value
            End Set
        End Property

        ''' <summary>
        ''' Invoked with the tile itself as sender by OnListItemActivate and the Open context entry;
        ''' Nothing makes activation do nothing.
        ''' </summary>
        Public Property OnClick As EventHandler
            Get
                Return _clickHandler
            End Get
            Set
                _clickHandler = Value
            End Set
        End Property
    End Class

    Private ListViewHelper As ListViewToolTipHelper

    Private Const RegistryProductName As String = "QW6"

    Public Event NewApplication(ByVal sender As Object, ByVal e As EventArgs)
    Public Event OpenApplication(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ManageRules(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ManageStatistics(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ManageUnits(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ManageDirectoryFiles(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ManagePopups(ByVal sender As Object, ByVal e As EventArgs)
    Public Event EditGlobalScript(ByVal sender As Object, ByVal e As EventArgs)
    Public Event EditFolderScript(ByVal sender As Object, ByVal e As EventArgs)


    ''' <summary>
    ''' Rebuilds every tile from scratch, so it can be called again when the user or their rights
    ''' change; clearing items and groups first keeps a second call from duplicating them. The
    ''' groups must exist before any AddListViewItem call, because each tile looks up its group by
    ''' key.
    ''' </summary>
    Public Sub RefreshMenu()

        With BeginItemsListView
            .Items.Clear()
            .Groups.Clear()
            ' Standard activation raises ItemActivate on double-click or Enter, which
            ' OnListItemActivate turns into a call to the tile's handler.
            .Activation = ItemActivation.Standard
            ' Built-in item tooltips stay off because BeginItemsListView_ItemMouseHover shows its
            ' own titled tooltip below the tile.
            .ShowItemToolTips = False
            .TooltipEnabled = False
            .DoubleBuffer(True)

            .Groups.Add("ApplicationsGroup", "Applications")
            .Groups.Add("SharedGroup", "Shared Data and Scripts")
            .Groups.Add("ToolsGroup", "Tools and Utilities")


            '--------------------------------------------------------------------------------------
            'In certain case we want to shortcut the displaying of menus
            'to avoid extra mantainance, we display the darn thing here depending if we are
            'an admin, or user, etc...
            'This only applies if we are an administrator, other wise different rules
            'will be applied
            Dim isRecovery As Boolean = False
            ' With no current user, isRecovery stays False and the ordinary rights checks below
            ' decide which tiles appear.
            If AdminViewModel.Instance.CurrentUser IsNot Nothing Then
                isRecovery = AdminViewModel.Instance.CurrentUser.IsRecovery
            End If

            ' A recovery user skips both blocks guarded by isRecovery = False and sees only the
            ' Security Administrator tile; the groups left without tiles are removed at the end.
            If isRecovery = False Then
                ' App admin rights gate the whole Applications group; without them it gets no
                ' tiles and is dropped by the cleanup loop.
                If AdminViewModel.Instance.CheckAppAdminRights() Then
                    AddListViewItem("OpenApplication", "Maintain Application", "ApplicationsGroup", StringResources.Instance.GetString("OpenAppToolTip"), AddressOf OnOpenApplication)
                    AddListViewItem("NewApplication", "Create Application", "ApplicationsGroup", StringResources.Instance.GetString("NewAppToolTip"), AddressOf OnNewApplication)
                    AddListViewItem("ManagePopups", "Popups", "ApplicationsGroup", StringResources.Instance.GetString("ManagePopupsToolTip"), AddressOf OnManagePopups)
                    ' Spec Manager needs both app admin rights (the enclosing check) and spec
                    ' manager rights; OnStartQWSpecManager tests both again when clicked.
                    If AdminViewModel.Instance.CheckSpecManagerRights Then
                        AddListViewItem("QWSpecManager", "Spec Manager", "ApplicationsGroup", StringResources.Instance.GetString("QWSpecManagerTooltip"), AddressOf OnStartQWSpecManager)
                    End If

                End If

                ' Configuration manager rights gate every Shared Data tile except Security
                ' Administrator, which is decided separately below.
                If AdminViewModel.Instance.CheckConfigurationManagerRights Then
                    AddListViewItem("DirectoryFiles", "Directory Files", "SharedGroup", StringResources.Instance.GetString("DirectoryFileToolTip"), AddressOf OnManageDirectoryFiles)
                    AddListViewItem("ManageUnits", "Units of Measure", "SharedGroup", StringResources.Instance.GetString("ManageUnitsToolTip"), AddressOf OnManageUnits)
                    AddListViewItem("ManageStats", "Statistics", "SharedGroup", StringResources.Instance.GetString("ManageStatsToolTip"), AddressOf OnManageStatistics)
                    AddListViewItem("ManageRules", "Rules & Alarms", "SharedGroup", StringResources.Instance.GetString("ManageRulesToolTip"), AddressOf OnManageRules)
                    AddListViewItem("GlobalScript", "Script Editor", "SharedGroup", StringResources.Instance.GetString("EditGlobalScriptToolTip"), AddressOf OnEditGlobalScript)
                    AddListViewItem("QWSharedConfig", "Shared Config", "SharedGroup", StringResources.Instance.GetString("SharedConfigToolTip"), AddressOf OnStartQWSharedConfig)
                    AddListViewItem("EmailConfig", "Email Settings", "SharedGroup", StringResources.Instance.GetString("EmailConfigToolTip"), AddressOf OnStartEmailConfig)
                End If
            End If


            ' A recovery user always gets this tile, whatever the security-admin check says; for
            ' anyone else that check alone decides. Because it is placed in SharedGroup, that
            ' group can survive even when the configuration rights check above fails.
            If (isRecovery = True) OrElse AdminViewModel.Instance.CheckSecurityAdminRights() Then
                ' The lambda adapts the parameterless OnStartQWSecurity to the EventHandler
                ' parameter; the same wrapping is used for the other parameterless handlers below.
                AddListViewItem("QWSecurity", "Security Administrator", "SharedGroup", StringResources.Instance.GetString("QWSecurityAdmin"), Sub() OnStartQWSecurity())
            End If

            If isRecovery = False Then
                ' Every Tools and Utilities tile hangs on this one right; without it ToolsGroup
                ' stays empty and is removed.
                If AdminViewModel.Instance.CheckToolsAndUtilitiesManagerRights() Then
                    AddListViewItem("QueryServer", "Query License Server", "ToolsGroup", StringResources.Instance.GetString("QueryServerTooltip"), Sub() OnQueryServer())


                    ' The audit log tile appears only when the shared configuration reports
                    ' centralized logs; the flag is read again on every RefreshMenu call.
                    If PELTENOR.Core.Configuration.Options.SharedConfigOptions.AreLogsCentralized Then
                        AddListViewItem("AuditLogs", "View Audit Logs", "ToolsGroup", StringResources.Instance.GetString("AuditLogsTooltip"), Sub() OnShowAuditLogs())
                    End If

                    AddListViewItem("QWMerge", "Merge Applications", "ToolsGroup", StringResources.Instance.GetString("QWMergeToolTip"), AddressOf OnStartQWMerge)
                    AddListViewItem("QWUtilities", "Utilities", "ToolsGroup", StringResources.Instance.GetString("QWUtilitiesToolTip"), AddressOf OnStartQWUtilities)
                    'QWSumStatToolTip has been added to StringResources
                    AddListViewItem("QWSumStat", "SumStat Reporter", "ToolsGroup", StringResources.Instance.GetString("QWSumStatToolTip"), AddressOf OnStartQWSumStat)
                    AddListViewItem("QWScheduler", "Task Scheduler", "ToolsGroup", StringResources.Instance.GetString("QWSchedulerToolTip"), AddressOf OnStartQWScheduler)
                    AddListViewItem("QWSqlWizard", "SQL Wizard", "ToolsGroup", StringResources.Instance.GetString("QWSqlWizardToolTip"), AddressOf OnStartQWSqlWizard)
                    AddListViewItem("QWXLtoQW", "Excel to QW Importer", "ToolsGroup", StringResources.Instance.GetString("QWXLTOQWToolTip"), AddressOf OnStartQWXLtoQW)
                    AddListViewItem("QWBackup", "Backup Application(s)", "ToolsGroup", StringResources.Instance.GetString("QWBackupToolTip"), AddressOf OnStartQWBackup)
                    AddListViewItem("QWRestore", "Restore Application", "ToolsGroup", StringResources.Instance.GetString("QWRestoreToolTip"), Sub() OnStartQWRestore())

                    AddListViewItem("QWFilePack", "Application(s) File Packager", "ToolsGroup", StringResources.Instance.GetString("QWFilePackToolTip"), AddressOf OnStartQWFilePack)
                    AddListViewItem("QWCheck", "Application Checker", "ToolsGroup", StringResources.Instance.GetString("QWCheckToolTip"), AddressOf OnStartQWCheck)
                    ' RS232 Admin Utility
                    AddListViewItem("QWRS232Admin", "RS232 Administrator", "ToolsGroup", StringResources.Instance.GetString("QWRS232Admin"), Sub() OnStartQWRS232Admin())
                    AddListViewItem("QWVersion", "Version Checker", "ToolsGroup", StringResources.Instance.GetString("QWVersionTooltip"), AddressOf OnStartQWVersion)
                    ' The documenter tile appears only while preview features are enabled in the
                    ' global options.
                    If AdminViewModel.Instance.Settings.GlobalOptions.EnablePreviewFeatures Then
                        AddListViewItem("QWDocumenter", "Applications Documenter (Preview)", "ToolsGroup", StringResources.Instance.GetString("QW6Documenter"), AddressOf OnStartDocumenter)
                    End If
                    AddListViewItem("QWBatchCheck", "Batch Application Checker", "ToolsGroup", StringResources.Instance.GetString("QWBatchCheckToolTip"), AddressOf OnStartBatchCheck)
                    AddListViewItem("QWBatchMove", "Batch Move Utility", "ToolsGroup", StringResources.Instance.GetString("QWBatchMoveToolTip"), AddressOf OnStartBatchMove)
                    AddListViewItem("QWTestIO", "IO Test Utility", "ToolsGroup", StringResources.Instance.GetString("QWTestIOToolTip"), AddressOf OnStartTestIO)
                End If

            End If


            'Remove empty groups
            For i As Integer = Me.BeginItemsListView.Groups.Count - 1 To 0 Step -1
                ' The loop runs from the last group down so that RemoveAt never shifts a group not
                ' yet visited; e.g. with three groups where only ToolsGroup (index 2) is empty, i
                ' = 2 removes it and indices 1 and 0 are unaffected.
                If Me.BeginItemsListView.Groups(i).Items.Count < 1 Then
                    Me.BeginItemsListView.Groups.RemoveAt(i)
                End If
            Next


        End With
    End Sub

    ''' <summary>
    ''' The order matters: InitializeComponent creates the controls used afterwards, RefreshMenu
    ''' adds the tiles, then activation and icons are attached. Tiles refer to icons by ImageKey, so
    ''' the image list can be filled after the tiles exist and assigned last.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()

        With BeginViewToolTip
            .Active = True
            .IsBalloon = False
        End With

        Me.RefreshMenu()
        ' Attached with AddHandler once per instance; attaching it a second time would run each
        ' tile's action twice per activation.
        AddHandler BeginItemsListView.ItemActivate, (AddressOf OnListItemActivate)

        ' Keys here must equal the item keys used in RefreshMenu, because the short
        ' AddListViewItem overload reuses the item key as the image key; a tile whose key is not
        ' found here shows no icon.
        With ListViewLargeImageList.Images
            .Add("OpenApplication", My.Resources.OpenApplication32x32)
            .Add("CloneApplication", My.Resources.CloneApplication32x32)
            .Add("NewApplication", My.Resources.DocumentNew32x32)
            .Add("QueryServer", My.Resources.ServerView32x32)
            .Add("DirectoryFiles", My.Resources.DirectoryFiles32x32)
            .Add("ManageUnits", My.Resources.ManageUnits32x32)
            .Add("ManageStats", My.Resources.ManageStats32x32)
            .Add("ManageRules", My.Resources.ManageAlarmsGear_32x32)
            .Add("ManagePopups", My.Resources.popupeditor_32x32)
            .Add("GlobalScript", My.Resources.GlobalScript32x32)
            .Add("QWMerge", My.Resources.QWMerge32x32)
            .Add("QWUtilities", My.Resources.QWUtilities32x32)
            .Add("QWSumStat", My.Resources.sumstat_32x32)
            .Add("QWScheduler", My.Resources.QWScheduler32x32)
            .Add("QWSqlWizard", My.Resources.QWSqlWizard32x32)
            .Add("QWXLtoQW", My.Resources.excel_qw_import_32x32)
            .Add("QWBackup", My.Resources.bakup_application_32x32)
            .Add("QWArchive", My.Resources.Archive32x32)
            .Add("QWFilePack", My.Resources.PackageNew32x32)
            .Add("QWCheck", My.Resources.application_checker_32x32)
            .Add("QWSharedConfig", My.Resources.shared_config_32x32)
            .Add("ApplicationIcon", My.Resources.ApplicationFile32x32)
            .Add("QWSecurity", My.Resources.QWSecurity32x32)
            ' RS232 Admin Utility
            .Add("QWRS232Admin", My.Resources.rs232_32x321)
            .Add("QWVersion", My.Resources.version_checker_32x32)
            .Add("QWSpecManager", My.Resources.spec_manager_32x32)
            .Add("QWDocumenter", My.Resources.application_documenter_32x32)
            .Add("QWBatchCheck", My.Resources.batch_application_checker_32x32)
            .Add("QWBatchMove", My.Resources.batch_move_utility_32x32)
            .Add("QWTestIO", My.Resources.iotest_32x32)
            .Add("EmailConfig", My.Resources.emailsettings_32x32)
            .Add("QWRestore", My.Resources.restore_application_32x32)
            .Add("AuditLogs", My.Resources.AuditLogs32x32)

        End With

        BeginItemsListView.LargeImageList = ListViewLargeImageList

    End Sub

    ''' <summary>
    ''' Launches the IO test utility from the install folder. When the install path is null or
    ''' empty, nothing happens and no message is shown; the other executable-launching handlers
    ''' below follow the same pattern.
    ''' </summary>
    Private Sub OnStartTestIO(ByVal sender As Object, ByVal e As EventArgs)
        Dim path = Utils.GetInstallPath()
        If Not String.IsNullOrEmpty(path) Then
            StartProcess(System.IO.Path.Combine(path, "QW6TestIO.exe"))
        End If
    End Sub

    Private Sub OnStartBatchCheck(ByVal sender As Object, ByVal e As EventArgs)
        Dim path = Utils.GetInstallPath()
        If Not String.IsNullOrEmpty(path) Then
            StartProcess(System.IO.Path.Combine(path, "QW6BatchCheck.exe"))
        End If
    End Sub

    Private Sub OnStartBatchMove(ByVal sender As Object, ByVal e As EventArgs)
        Dim path = Utils.GetInstallPath()
        If Not String.IsNullOrEmpty(path) Then
            StartProcess(System.IO.Path.Combine(path, "QWBatchMove.exe"))
        End If
    End Sub

    Private Sub OnStartDocumenter(ByVal sender As Object, ByVal e As EventArgs)
        Dim path = Utils.GetInstallPath()
        If Not String.IsNullOrEmpty(path) Then
            StartProcess(System.IO.Path.Combine(path, "QW6Documenter.exe"))
        End If
    End Sub

    ''' <summary>
    ''' Rights are checked again at click time, not only when the menu was built, so a tile that is
    ''' still on screen after rights change cannot start Spec Manager; failing either check shows an
    ''' Access Denied box instead.
    ''' </summary>
    Private Sub OnStartQWSpecManager(ByVal sender As Object, ByVal e As EventArgs)
        If Not AdminViewModel.Instance.CheckAppAdminRights OrElse Not AdminViewModel.Instance.CheckSpecManagerRights Then
            MessageBox.Show("You do not have the necessary security permissions to open Spec Manager.", "Access Denied", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        Else
            Dim path = Utils.GetInstallPath()
            If Not String.IsNullOrEmpty(path) Then
                StartProcess(System.IO.Path.Combine(path, "QW6SpecManager.exe"))
            End If
        End If
    End Sub

    Private Sub OnstartQWDebug(ByVal sender As Object, ByVal e As EventArgs)
        Dim path = Utils.GetInstallPath()
        If Not String.IsNullOrEmpty(path) Then
            StartProcess(System.IO.Path.Combine(path, "QW6Debug.exe"))
        End If
    End Sub

    ''' <summary>
    ''' Short overload: the item key doubles as the image key, so it must also be a key added to
    ''' ListViewLargeImageList in the constructor.
    ''' </summary>
    Private Sub AddListViewItem(ByVal itemKey As String, ByVal itemText As String, ByVal groupKey As String, ByVal toolTipText As String, ByVal onClick As EventHandler)
        AddListViewItem(itemKey, itemText, groupKey, itemKey, toolTipText, onClick)
    End Sub

    ''' <summary>
    ''' Creates one tile and appends it to the list. groupKey must name a group that RefreshMenu has
    ''' already created, and every tile shares BeginViewContextMenuStrip as its context menu.
    ''' </summary>
    Private Sub AddListViewItem(ByVal itemKey As String, ByVal itemText As String, ByVal groupKey As String, ByVal imageKey As String, ByVal toolTipText As String, ByVal onClick As EventHandler)

        Dim CustomizedItemText As String = itemText
        ' Captions that start with "QW" get a line break after those two letters, e.g. "QWMerge"
        ' becomes "QW" with "Merge" on the next line of the tile.
        If CustomizedItemText.StartsWith("QW") Then
            CustomizedItemText = CustomizedItemText.Insert(2, ControlChars.CrLf)
        End If

        ' Name keeps the key that BeginItemsListView_MouseClick tests for the "RF" prefix, and
        ' OnClick is the handler that activation later invokes.
        Dim tile = New ListViewItemEx With {
            .Name = itemKey,
            .Text = CustomizedItemText,
            .ImageKey = imageKey,
            .Group = BeginItemsListView.Groups(groupKey),
            .ToolTipText = toolTipText,
            .OnClick = onClick,
            .ContextMenu = BeginViewContextMenuStrip
        }
        BeginItemsListView.Items.Add(tile)
    End Sub

    ''' <summary>
    ''' Raises the <see cref="E:System.Windows.Forms.UserControl.Load"></see> event.
    ''' </summary>
    ''' <param name="e">An <see cref="T:System.EventArgs"></see> that contains the event data.</param>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' Only defers to the base class; the tiles are built in the constructor, not on load.
        MyBase.OnLoad(e)

    End Sub

    ''' <summary>
    ''' Like the other Manage, Edit and Show handlers in this class, this only forwards to
    ''' AdminViewModel.Instance, which owns the actual dialog or workflow.
    ''' </summary>
    Private Sub OnNewApplication(ByVal sender As Object, ByVal e As EventArgs)
        AdminViewModel.Instance.NewApplication()
    End Sub


    ''' <summary>
    ''' Expects the sender to be a list item whose second sub-item holds a file path. For a missing
    ''' or unreachable file it shows a prompt whose default button is No; only Yes removes the path
    ''' from settings, raises the recent-files change and drops the item from the list.
    ''' </summary>
    Private Sub OnLoadApplication(ByVal sender As Object, ByVal e As EventArgs)
        Dim item = CType(sender, ListViewItem)
        Dim fileName = item.SubItems(1).Text

        If Not System.IO.File.Exists(fileName) Then 'If file doesn't exists, remove it from line.
            'If the file no longer exists, prompt the user for removal of it from the recently oppened file list.
            If (MessageBox.Show("The specified file no longer exists or is inaccessible. Would you like to remove it from the recent files list?", My.Application.Info.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes) Then
                AdminViewModel.Instance.Settings.RemoveRecentFile(fileName)
                AdminViewModel.Instance.RaiseRecentFilesListChanged()
                item.Remove()
            End If
        Else 'otherwise load it properly
            ' An existing file is loaded only for a user with app admin rights; otherwise the call
            ' does nothing and shows no message.
            If AdminViewModel.Instance.CheckAppAdminRights() Then
                AdminViewModel.Instance.LoadApplication(fileName)
            End If
        End If

    End Sub

    Private Sub OnOpenApplication(ByVal sender As Object, ByVal e As EventArgs)
        AdminViewModel.Instance.OpenApplication()
    End Sub

    Private Sub OnManageDirectoryFiles(ByVal sender As Object, ByVal e As EventArgs)

        AdminViewModel.Instance.ShowDirectoryEditor()
    End Sub

    Private Sub OnManageUnits(ByVal sender As Object, ByVal e As EventArgs)
        AdminViewModel.Instance.ShowUnitsEditor()
    End Sub

    Private Sub OnManageStatistics(ByVal sender As Object, ByVal e As EventArgs)
        AdminViewModel.Instance.ShowStatsEditor()
    End Sub

    Private Sub OnManageRules(ByVal sender As Object, ByVal e As EventArgs)
        AdminViewModel.Instance.ShowRulesEditor()
    End Sub

    Private Sub OnManagePopups(ByVal sender As Object, ByVal e As EventArgs)
        AdminViewModel.Instance.ShowPopupEditor()
    End Sub

    Private Sub OnEditGlobalScript(ByVal sender As Object, ByVal e As EventArgs)
        AdminViewModel.Instance.ShowGlobalScriptEditor()
    End Sub

    Private Sub OnCloneApplicationButton(ByVal sender As Object, ByVal e As EventArgs)
        AdminViewModel.Instance.ShowCloneDialog()
    End Sub

    Private Sub OnStartQWMerge(ByVal sender As Object, ByVal e As EventArgs)
        Dim path = Utils.GetInstallPath()
        If Not String.IsNullOrEmpty(path) Then
            StartProcess(System.IO.Path.Combine(path, "QW6Merge.exe"))
        End If
    End Sub

    Private Sub OnStartQWUtilities(ByVal sender As Object, ByVal e As EventArgs)
        Dim path = Utils.GetInstallPath()
        If Not String.IsNullOrEmpty(path) Then
            StartProcess(System.IO.Path.Combine(path, "QW6Utilities.exe"))
        End If
    End Sub

    Private Sub OnStartQWSumStat(ByVal sender As Object, ByVal e As EventArgs)
        Dim path = Utils.GetInstallPath()
        If Not String.IsNullOrEmpty(path) Then
            StartProcess(System.IO.Path.Combine(path, "QW6SumStat.exe"))
        End If
    End Sub

    Private Sub OnStartQWScheduler(ByVal sender As Object, ByVal e As EventArgs)
        Dim path = Utils.GetInstallPath()
        If Not String.IsNullOrEmpty(path) Then
            StartProcess(System.IO.Path.Combine(path, "QW6Schedule.exe"))
        End If
    End Sub

    Private Sub OnStartQWSqlWizard(ByVal sender As Object, ByVal e As EventArgs)
        Dim path = Utils.GetInstallPath()
        If Not String.IsNullOrEmpty(path) Then
            StartProcess(System.IO.Path.Combine(path, "QW6SqlWiz.exe"))
        End If
    End Sub

    Private Sub OnStartQWXLtoQW(ByVal sender As Object, ByVal e As EventArgs)
        Dim path = Utils.GetInstallPath()
        If Not String.IsNullOrEmpty(path) Then
            StartProcess(System.IO.Path.Combine(path, "QW6XLToQW.exe"))
        End If
    End Sub


    Private Sub OnStartQWBackup(ByVal sender As Object, ByVal e As EventArgs)
        Dim path = Utils.GetInstallPath()
        If Not String.IsNullOrEmpty(path) Then
            StartProcess(System.IO.Path.Combine(path, "QW6Backup.exe"))
        End If
    End Sub

    Private Sub OnStartQWFilePack(ByVal sender As Object, ByVal e As EventArgs)
        Dim path = Utils.GetInstallPath()
        If Not String.IsNullOrEmpty(path) Then
            StartProcess(System.IO.Path.Combine(path, "QW6FilePack.exe"))
        End If
    End Sub

    Private Sub OnStartQWCheck(ByVal sender As Object, ByVal e As EventArgs)
        Dim path = Utils.GetInstallPath()
        If Not String.IsNullOrEmpty(path) Then
            StartProcess(System.IO.Path.Combine(path, "QW6Check.exe"))
        End If
    End Sub

    Private Sub OnStartQWVersion(ByVal sender As Object, ByVal e As EventArgs)
        Dim path = Utils.GetInstallPath()
        If Not String.IsNullOrEmpty(path) Then
            StartProcess(System.IO.Path.Combine(path, "QW6Version.exe"))
        End If
    End Sub
    ''' <summary>
    ''' No rights check happens here; whether the tile exists at all is decided in RefreshMenu,
    ''' including for recovery users.
    ''' </summary>
    Private Sub OnStartQWSecurity()
        AdminViewModel.Instance.ShowSecurityEditor()
    End Sub
    Private Sub OnStartEmailConfig(ByVal sender As Object, ByVal e As EventArgs)
        AdminViewModel.Instance.ShowEmailServerEditor()
    End Sub
    ''' <summary>
    ''' Starts the given executable and turns any failure, such as a missing file, into an error box
    ''' captioned with the product name, so the exception does not escape the click handler.
    ''' </summary>
    Private Sub StartProcess(ByVal fileName As String)
        Try
            System.Diagnostics.Process.Start(fileName)
        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub OnStartQWSharedConfig(ByVal sender As Object, ByVal e As EventArgs)
        Dim path = Utils.GetInstallPath()
        If Not String.IsNullOrEmpty(path) Then
            StartProcess(System.IO.Path.Combine(path, "QW6SharedConfig.exe"))
        End If
    End Sub

    ' RS232 Admin Utility
    Private Sub OnStartQWRS232Admin()
        Dim path = Utils.GetInstallPath()
        If Not String.IsNullOrEmpty(path) Then
            StartProcess(System.IO.Path.Combine(path, "QW6RS232Admin.exe"))
        End If
    End Sub

    ''' <summary>
    ''' Runs the handler of the first selected tile, passing the tile as sender. DirectCast relies
    ''' on every item being a ListViewItemEx, which holds for all tiles added through
    ''' AddListViewItem; with no selection or no handler nothing happens.
    ''' </summary>
    Private Sub OnListItemActivate(ByVal sender As Object, ByVal e As EventArgs)

        If BeginItemsListView.SelectedItems.Count > 0 Then
            Dim item = DirectCast(BeginItemsListView.SelectedItems(0), BeginView.ListViewItemEx)
            If item.OnClick IsNot Nothing Then
                item.OnClick.Invoke(item, EventArgs.Empty)
            End If
        End If
    End Sub

#Region "Context menu"

    ''' <summary>
    ''' Shows the tile's tooltip text just below its bottom-left corner for 3000 ms, with the tile
    ''' caption as title; hiding it first restarts the tooltip when the pointer moves from one tile
    ''' to another.
    ''' </summary>
    Private Sub BeginItemsListView_ItemMouseHover(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemMouseHoverEventArgs) Handles BeginItemsListView.ItemMouseHover

        Dim location As New Point(e.Item.Bounds.Left, e.Item.Bounds.Bottom)
        BeginViewToolTip.ToolTipTitle = e.Item.Text
        BeginViewToolTip.Hide(BeginItemsListView)
        BeginViewToolTip.Show(e.Item.ToolTipText, e.Item.ListView, location, 3000)

    End Sub

    Private Sub BeginItemsListView_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BeginItemsListView.MouseClick

        'Show ContextMenu
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            ' GetItemAt returns Nothing over empty space, so a right-click between tiles shows no
            ' menu; CType assumes any item hit is a ListViewItemEx.
            Dim item = CType(Me.BeginItemsListView.GetItemAt(e.X, e.Y), ListViewItemEx)
            If item IsNot Nothing Then
                ' Selecting the clicked item lets the Open and Remove entries, which read
                ' SelectedItems, find the tile that was right-clicked.
                item.Selected = True

                If item.ContextMenu IsNot Nothing Then

                    ' Remove and its separator are shown only for items whose name starts with
                    ' "RF"; none of the keys RefreshMenu uses start that way, so for its tiles
                    ' both stay hidden.
                    If item.Name.StartsWith("RF") Then
                        Me.ContextMenuToolStripSeparator.Visible = True
                        Me.RemoveToolStripContextMenuItem.Visible = True
                    Else
                        Me.ContextMenuToolStripSeparator.Visible = False
                        Me.RemoveToolStripContextMenuItem.Visible = False
                    End If

                    item.ContextMenu.Show(Me.BeginItemsListView, e.X, e.Y)
                End If
            End If
        End If

    End Sub

    Private Sub OpenToolStripContextMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenToolStripContextMenuItem.Click
        Dim item As ListViewItemEx = Nothing

        ' Acts only when exactly one item is selected, so Open runs the single tile that was
        ' right-clicked and does nothing for a multiple selection.
        If Me.BeginItemsListView.SelectedItems.Count = 1 Then
            item = CType(Me.BeginItemsListView.SelectedItems.Item(0), ListViewItemEx)
        End If
        If (item IsNot Nothing) Then
            item.OnClick.Invoke(item, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Treats the selected item's second sub-item as a recent-file path: removes it from settings,
    ''' raises the recent-files change on the view model, then removes the item from this list.
    ''' </summary>
    Private Sub RemoveToolStripContextMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveToolStripContextMenuItem.Click
        If Me.BeginItemsListView.SelectedItems.Count > 0 Then
            Dim item As ListViewItem = Me.BeginItemsListView.SelectedItems(0)
            If (item IsNot Nothing) Then
                'Remove item from Configuration
                Dim fileName As String = item.SubItems(1).Text
                AdminViewModel.Instance.Settings.RemoveRecentFile(fileName)
                AdminViewModel.Instance.RaiseRecentFilesListChanged()
                'Remove from from ListView.
                item.Remove()
            End If
        End If
    End Sub

#End Region

    Private Sub OnStartQWArchive()
        AdminViewModel.Instance.ShowArchiveDialog()
    End Sub

    Private Sub OnStartQWRestore()
        AdminViewModel.Instance.ShowRestoreDialog()
    End Sub


    ''' <summary>
    ''' Will Query the License Server.
    ''' </summary>
    Private Sub OnQueryServer()
        AdminViewModel.Instance.ShowQueryServerDialog()
    End Sub

    ''' <summary>
    ''' Rights are checked again at click time; on success the audit log dialog opens with Nothing
    ''' as its first argument and the All type filter.
    ''' </summary>
    Private Sub OnShowAuditLogs()
        If Not AdminViewModel.Instance.CheckToolsAndUtilitiesManagerRights Then
            MessageBox.Show("You do not have the necessary security permissions to do view audit logs.", "Access Denied", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        Else
            AdminViewModel.Instance.ShowAuditLogsDialog(Nothing, PELTENOR.UI.WinForms.Features.AuditLogs.AuditLogTypeFilter.All)
        End If
    End Sub

End Class
