' Hosts one tab per open application model, a begin page and a collapsible undo panel, and routes
' menu and toolbar commands to the shared AdminViewModel singleton. The selected tab and
' AdminViewModel.Instance.CurrentApplication are kept in step both ways, and most commands act on
' that current application through GetViewModel. Save, save-as and schema save start an async
' task, show a modal ProgressDialog, and let a continuation on the UI thread reopen the model and
' close the dialog. After that, the task's status decides between Invalidate, SetModified and an
' error message. OnLoad subscribes to the view model's events and OnFormClosed detaches them,
' while OnFormClosing prompts for unsaved work and stores window placement before the settings are
' disposed.
Imports System.IO
Imports System.ComponentModel
Imports QW.Logging
Imports Lorvilor.QualityWindow.Domain
Imports Lorvilor.QualityWindow.SecurityDomain
Imports System.Threading
Imports System.Threading.Tasks

Public Class MainForm2
    ''' <summary>
    ''' Logger bound to the MainForm2 type; the save, save-as and move failure paths write to it,
    ''' passing the calling method's name as the {name} argument.
    ''' </summary>
    Private ReadOnly _Logger As QWLogger = New QWLogger(GetType(MainForm2))

    ''' <summary>
    ''' Builds the designer-made controls, then creates the begin view in code and docks it in
    ''' BeginTabPage, with that page's layout suspended while the view is placed.
    ''' </summary>
    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.BeginTabPage.SuspendLayout()

        ' Assigning this WithEvents field is what attaches the handlers declared with Handles
        ' BeginView1.OpenApplication and BeginView1.NewApplication, because VB wires Handles
        ' clauses whenever such a field is set.
        Me.BeginView1 = New QW6Admin.BeginView
        Me.BeginTabPage.Controls.Add(Me.BeginView1)
        '
        'BeginView1
        '
        Me.BeginView1.BackColor = System.Drawing.SystemColors.Control
        Me.BeginView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BeginView1.Location = New System.Drawing.Point(0, 6)
        Me.BeginView1.Margin = New System.Windows.Forms.Padding(4)
        Me.BeginView1.Name = "BeginView1"
        Me.BeginView1.Size = New System.Drawing.Size(1000, 610)
        Me.BeginView1.TabIndex = 0
        '
        'BeginTabPage
        '
        Me.BeginTabPage.ResumeLayout(False)

    End Sub

#Region " Form events "
    ''' <summary>
    ''' Wires the form to the shared AdminViewModel: registers itself as MainForm, restores the
    ''' saved window placement, sets the caption, subscribes to model events, and docks the undo
    ''' dialog in the right split panel. MyBase.OnLoad raises the Load event before any of this
    ''' setup runs.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        AdminViewModel.Instance.MainForm = Me

        Extensions.UseCustomToolstripRenderer(ToolStrip1)

        '= check if settings are beyond available screen real estate...
        AdminViewModel.Instance.Settings.ValidateWindowBounds(Me.DesktopBounds)

        '= set window size
        Me.SetDesktopBounds(AdminViewModel.Instance.Settings.WindowBounds.Left, AdminViewModel.Instance.Settings.WindowBounds.Top, AdminViewModel.Instance.Settings.WindowBounds.Width, AdminViewModel.Instance.Settings.WindowBounds.Height)
        ' A saved Minimized state is never applied, so the window always opens visible;
        ' OnFormClosing stores Normal for a minimized window anyway.
        If AdminViewModel.Instance.Settings.WindowState <> FormWindowState.Minimized Then
            Me.WindowState = AdminViewModel.Instance.Settings.WindowState
        End If

        Dim asmInfo As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo = My.Application.Info
        Me.Text = asmInfo.Title & " build " & String.Format("{0}.{1}.{2}", asmInfo.Version.Major, asmInfo.Version.Minor, asmInfo.Version.Revision)
        UpdateRecentFilesMenuItem()

        ' Every AddHandler in this method has a matching RemoveHandler in OnFormClosed; a new
        ' subscription must be added in both places or the singleton keeps a reference to this
        ' form after it closes.
        AddHandler AdminViewModel.Instance.CurrentApplicationChanged, AddressOf OnCurrentApplicationChanged

        '= show current user
        Me.CurrentUserToolStripMenuItem.Visible = True
        AddHandler AdminViewModel.Instance.CurrentUserChanged, AddressOf OnCurrentUserChanged
        AddHandler AdminViewModel.Instance.ApplicationsChanged, AddressOf OnApplicationsCollectionChanged


        AddHandler AdminViewModel.Instance.CurrentApplicationPropertyChanged, AddressOf OnCurrentApplicationPropertyChanged
        AddHandler AdminViewModel.Instance.RecentFilesListChanged, AddressOf OnRecentFilesListChanged

        '= handle undo dialog
        AddHandler AdminViewModel.Instance.UndoDialog.FormClosing, AddressOf OnUndoFormClosing
        ' The undo dialog instance belongs to the AdminViewModel and is reparented into Panel2
        ' here; OnFormClosed takes it out of its parent again so it is not disposed along with
        ' this form's controls.
        Me.SplitContainer1.Panel2.Controls.Add(AdminViewModel.Instance.UndoDialog)

        ' Sets menu enabled states from the current application and user before any application
        ' tab exists.
        UpdateWorkspace()

        RefreshCurrentUser()
    End Sub

    ''' <summary>
    ''' Creates a tab for every application the singleton already holds. Each AddView selects its
    ''' new tab, so the last one ends selected and, through TabControlEx1_SelectedIndexChanged,
    ''' becomes current. A failure is only logged, and the base Shown event is still raised
    ''' afterwards.
    ''' </summary>
    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        Try
            For Each model As ApplicationViewModel In AdminViewModel.Instance.Applications.AsEnumerable()
                AddView(model)
            Next
        Catch ex As Exception
            AdminViewModel.Instance.DataService.LogException(ex)
        End Try

        MyBase.OnShown(e)
    End Sub

    ''' <summary>
    ''' Runs before the FormClosing event: asks about every changed application tab, saves those
    ''' answered Yes, and cancels the close on Cancel or on a save that left the model invalid. Only
    ''' after all tabs pass are window bounds stored, settings committed and disposed, and MainForm
    ''' cleared. An early Return skips those steps and also skips MyBase.OnFormClosing, so the
    ''' FormClosing event and MainForm2_FormClosing do not run either.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        '= check for unsaved changes
        Dim dr As System.Windows.Forms.DialogResult = DialogResult.None
        For Each p As TabPage In Me.TabControlEx1.TabPages
            If TypeOf p Is ApplicationTabView Then
                Dim applicationModel As ApplicationViewModel = CType(p, ApplicationTabView).ViewModel
                If applicationModel.IsChanged Then
                    ' Each changed application gets its own prompt; No leaves it unsaved and moves
                    ' on to the next tab, while Cancel stops the whole close.
                    dr = MessageBox.Show(String.Format("Save changes to {0}?", applicationModel.Title), My.Application.Info.Title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    If dr = Windows.Forms.DialogResult.Cancel Then
                        e.Cancel = True
                        Return
                    ElseIf dr = Windows.Forms.DialogResult.Yes Then
                        ' OnSaveApplication always works on the current application, so this model
                        ' is made current first. Afterwards GetViewModel returns it, and IsValid
                        ' shows whether the save went through, because every failed or declined
                        ' save calls Invalidate.
                        AdminViewModel.Instance.CurrentApplication = applicationModel
                        OnSaveApplication()
                        If Not GetViewModel.IsValid Then
                            e.Cancel = True
                            Return
                        End If
                    End If
                End If
            End If
        Next

        '= store window size
        If Me.WindowState = FormWindowState.Maximized Then
            ' RestoreBounds is stored for maximized and minimized windows so the saved rectangle
            ' is the normal-size one. A minimized window is saved as Normal, which together with
            ' the check in OnLoad keeps the program from reopening minimized.
            AdminViewModel.Instance.Settings.WindowBounds = Me.RestoreBounds
            AdminViewModel.Instance.Settings.WindowState = FormWindowState.Maximized
        ElseIf Me.WindowState = FormWindowState.Minimized Then
            AdminViewModel.Instance.Settings.WindowBounds = Me.RestoreBounds
            AdminViewModel.Instance.Settings.WindowState = FormWindowState.Normal
        Else
            AdminViewModel.Instance.Settings.WindowBounds = Me.DesktopBounds
            AdminViewModel.Instance.Settings.WindowState = FormWindowState.Normal
        End If
        ' Changes are accepted before Dispose so the bounds and state just written are kept.
        AdminViewModel.Instance.Settings.AcceptChanges()
        AdminViewModel.Instance.Settings.Dispose()

        ' Cleared before the base call raises FormClosing, so MainForm2_FormClosing and whatever
        ' it triggers see MainForm as Nothing.
        AdminViewModel.Instance.MainForm = Nothing

        MyBase.OnFormClosing(e)
    End Sub

    ''' <summary>
    ''' Detaches every handler OnLoad added and unparents the undo dialog. TryGetInstance and
    ''' TryGetUndoDialog are used rather than Instance and UndoDialog, and when either returns
    ''' Nothing the matching cleanup is skipped.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        Dim avm As AdminViewModel = AdminViewModel.TryGetInstance
        If avm IsNot Nothing Then
            RemoveHandler avm.CurrentApplicationChanged, AddressOf OnCurrentApplicationChanged
            RemoveHandler avm.CurrentUserChanged, AddressOf OnCurrentUserChanged
            RemoveHandler avm.ApplicationsChanged, AddressOf OnApplicationsCollectionChanged
            RemoveHandler avm.CurrentApplicationPropertyChanged, AddressOf OnCurrentApplicationPropertyChanged
            RemoveHandler avm.RecentFilesListChanged, AddressOf OnRecentFilesListChanged

            Dim undoDialog As UndoStackDialog = avm.TryGetUndoDialog
            If undoDialog IsNot Nothing Then
                RemoveHandler undoDialog.FormClosing, AddressOf OnUndoFormClosing
                If undoDialog.Parent IsNot Nothing Then
                    undoDialog.Parent.Controls.Remove(undoDialog)
                End If
            End If
        End If

        MyBase.OnFormClosed(e)
    End Sub


#End Region


#Region " Toolstrip and menus "
    ''' <summary>
    ''' Recomputes the enabled state of the application and user menu items; it is called on load,
    ''' whenever a model raises DirtyStateChanged, and on every current-application change. Save
    ''' commands need unsaved changes in the current application, while the rest only need one to be
    ''' open. For example, a freshly opened, unchanged application enables Close and Save As but not
    ''' Save or Save All.
    ''' </summary>
    Private Sub UpdateWorkspace()
        Me.CloneApplicationToolStripMenuItem.Enabled = AdminViewModel.Instance.CurrentApplication IsNot Nothing

        Dim applicationIsOpen As Boolean = False
        Dim applicationIsChanged As Boolean = False
        If AdminViewModel.Instance.CurrentApplication IsNot Nothing Then
            applicationIsOpen = True
            If AdminViewModel.Instance.CurrentApplication.IsChanged Then
                applicationIsChanged = True
            End If
        End If

        Me.SaveApplicationToolStripMenuItem.Enabled = applicationIsChanged
        Me.SaveAllToolStripButton.Enabled = applicationIsChanged
        Me.SaveAllApplicationsToolStripMenuItem.Enabled = applicationIsChanged
        Me.SaveToolStripButton.Enabled = applicationIsChanged
        Me.SaveApplicationAsToolStripMenuItem.Enabled = applicationIsOpen
        Me.MoveApplicationToolStripMeuItem.Enabled = applicationIsOpen
        Me.ReloadCurrentApplicationToolStripMenuItem.Enabled = applicationIsOpen
        Me.CloseApplicationToolStripMenuItem.Enabled = applicationIsOpen
        Me.CloseAllApplicationsToolStripMenuItem.Enabled = applicationIsOpen
        Me.DeleteApplicationToolStripMenuItem.Enabled = applicationIsOpen
        Me.OpenInQWWorkstationToolStripMenuItem.Enabled = applicationIsOpen
        Me.ClearApplicationDataToolStripMenuItem.Enabled = applicationIsOpen
        Me.RenameApplicationToolStripMenuItem.Enabled = applicationIsOpen
        Me.CleanApplicationToolStripMenuItem.Enabled = applicationIsOpen
        Me.FilePackApplicationToolStripMenuItem.Enabled = applicationIsOpen
        Me.BackupApplicationToolStripMenuItem.Enabled = applicationIsOpen

        '= Reset menu status
        Me.CurrentUserToolStripMenuItem.Visible = True
        Me.LoginToolStripMenuItem.Enabled = True

        If AdminViewModel.Instance.CurrentUser Is Nothing Then
            Me.LogOutToolStripMenuItem.Enabled = False
            Me.ViewProfileToolStripMenuItem.Enabled = False
            Me.ChangePasswordToolStripMenuItem.Enabled = False
        Else
            Me.LogOutToolStripMenuItem.Enabled = True

            Me.ViewProfileToolStripMenuItem.Enabled = True
            Me.ChangePasswordToolStripMenuItem.Enabled = True
        End If

    End Sub
#End Region


    ''' <summary>
    ''' Wraps the given strings, in array order, in a new AutoCompleteStringCollection.
    ''' </summary>
    Private Function CreateAutoCompleteStringCollection(values As String()) As AutoCompleteStringCollection
        Dim stringCollection As New AutoCompleteStringCollection()
        stringCollection.AddRange(values)
        Return stringCollection
    End Function

    ''' <summary>
    ''' Help topics are opened by name through ShowHelp; the other help items in this form use
    ''' "Video Tutorials", "FAQ" and "Articles".
    ''' </summary>
    Private Sub EmailSupportToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EmailSupportToolStripMenuItem.Click
        AdminViewModel.Instance.ShowHelp("Technical Support")
    End Sub

    ''' <summary>
    ''' Closing goes through OnFormClosing, so unsaved applications are still prompted for and the
    ''' exit can be cancelled.
    ''' </summary>
    Private Sub ExitToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' exit application
        Me.Close()
    End Sub


    ''' <summary>
    ''' Shared by the toolbar button, the menu item and the begin view's OpenApplication event. This
    ''' form adds a tab only when the Applications collection raises Add, handled in
    ''' OnApplicationsCollectionChanged.
    ''' </summary>
    Private Sub OnOpenApplication(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenToolStripButton.Click, OpenApplicationToolStripMenuItem.Click, BeginView1.OpenApplication
        AdminViewModel.Instance.OpenApplication()
    End Sub

    Private Sub OnNewApplication(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewToolStripButton.Click, NewApplicationToolStripMenuItem.Click, BeginView1.NewApplication
        AdminViewModel.Instance.NewApplication()
    End Sub

    ''' <summary>
    ''' Rebuilds the Recent Applications submenu from Settings.RecentFiles, capped at ten entries:
    ''' with 3 files the loop runs 0 to 2, and with 15 it stops at 9. Item i is inserted at position
    ''' i and labelled from 1, e.g. "1. " plus the first path, so OnRecentFileItemClicked can map a
    ''' menu position straight back to a RecentFiles index.
    ''' </summary>
    Private Sub UpdateRecentFilesMenuItem()
        Me.RecentApplicationsToolStripMenuItem.DropDownItems.Clear()
        If AdminViewModel.Instance.Settings.RecentFiles.Count = 0 Then Exit Sub

        For i As Integer = 0 To Math.Min(9, AdminViewModel.Instance.Settings.RecentFiles.Count - 1)
            Dim fileName As String = AdminViewModel.Instance.Settings.RecentFiles(i)
            Dim mi As New ToolStripMenuItem((i + 1).ToString & ". " & fileName)
            AddHandler mi.Click, AddressOf OnRecentFileItemClicked
            Me.RecentApplicationsToolStripMenuItem.DropDownItems.Insert(i, mi)
        Next
    End Sub

    ''' <summary>
    ''' Looks for a file with the same path and the other application extension. "Plant.QWT6" checks
    ''' "Plant.QWT", and any other name, such as "Plant.qwt", checks "Plant.QWT6". The given file
    ''' itself is not tested for existence.
    ''' </summary>
    Private Function HasMoreThanOneApplicationForFileName(fileName As String) As Boolean
        Dim otherExtension As String = If(fileName.EndsWith("QWT6", StringComparison.InvariantCultureIgnoreCase), ".QWT", ".QWT6")
        Return IO.File.Exists(IO.Path.ChangeExtension(fileName, otherExtension))
    End Function

    ''' <summary>
    ''' Saves the current application in place. After the null check, every declined prompt and
    ''' every failure ends in viewModel.Invalidate; callers such as OnFormClosing and
    ''' ConfirmSaveViewModelChanges read IsValid afterwards to tell whether the save happened.
    ''' </summary>
    Private Sub OnSaveApplication()
        Dim viewModel = GetViewModel()
        If viewModel Is Nothing Then
            _Logger.LogError("[{name}] Error saving application, null model", NameOf(OnSaveApplication))
            MessageBox.Show("Unable to save. Could not get the model.", "Save Application", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        Try
            ' A new model is asked for a file name unless its name already ends in ".QWT"
            ' (case-sensitive) and no such file exists yet; a new "Plant.QWT6" is therefore always
            ' prompted for. An empty answer counts as a cancel.
            If viewModel.IsNew Then
                If Not viewModel.FileName.EndsWith(".QWT") OrElse IO.File.Exists(viewModel.FileName) Then
                    Dim appFileName As String = IO.Path.GetFileName(viewModel.FileName)
                    Dim fileName As String = Utils.GetSaveFileName(Me.Owner, "Please confirm the file name.", appFileName, viewModel.FilePath)
                    If String.IsNullOrEmpty(fileName) Then
                        viewModel.Invalidate()
                        Return
                    Else
                        viewModel.FileName = fileName
                    End If
                End If
            ElseIf viewModel.MajorVersion < 6 Then
                ' Models whose MajorVersion is below 6 need a Yes on this warning before saving;
                ' No cancels the save just as an empty file name does.
                If MessageBox.Show(My.Resources.labels.SaveQW5ApplicationToQW6DialogMessage, "QW6 Save", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = System.Windows.Forms.DialogResult.No Then
                    viewModel.Invalidate()
                    Return
                End If
            End If

            '= warning is another application with the same root file name exist in a different version.
            If HasMoreThanOneApplicationForFileName(viewModel.FileName) Then
                ' The label names the other format: saving "Plant.QWT6" while "Plant.QWT" exists
                ' puts "QWT" into the message, and the reverse puts "QWT6".
                Dim resultLabel As String = If(IO.Path.GetExtension(viewModel.FileName).EndsWith("QWT6", StringComparison.InvariantCultureIgnoreCase), "QWT", "QWT6")
                If MessageBox.Show(String.Format(My.Resources.labels.ExistingFileNameSaveApplicationDialog, resultLabel), "QW6 Application file name conflict", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = System.Windows.Forms.DialogResult.No Then
                    viewModel.Invalidate()
                    Return
                End If
            End If

            '= Update references if necessary
            viewModel.LogFile = System.IO.Path.GetFileName(Utils.ChangeFileExtension(viewModel.FileName, ".LOG"))

            ' LogFile has already been set to the bare file name with a .LOG extension. If
            ' Validate throws, the outer Catch invalidates the model and shows the message, and no
            ' task or dialog is started.
            viewModel.Validate()

            ' This step order is shared with the save-as and schema methods: start the task, queue
            ' a continuation on the UI synchronization context, then show the dialog modally. The
            ' continuation is posted to the UI message loop, which this method does not pump until
            ' ShowDialog, so the dialog is open before the continuation closes it.
            Using pd = New ProgressDialog()
                Using cts = New CancellationTokenSource()
                    Dim ct = cts.Token

                    ' The dialog holds the token source while the save runs; the continuation and
                    ' CloseDialog both set it back to Nothing before the Using blocks dispose the
                    ' source.
                    pd.CancellationSource = cts

                    AdminViewModel.Instance.DataService.RegisterProgressHandler(pd)
                    ' SaveAsync receives ct so cancellation can reach the save, while the
                    ' continuation is given CancellationToken.None and no options, so it runs
                    ' whatever the outcome and always closes the dialog.
                    Dim t = viewModel.SaveAsync(True, ct).ContinueWith(Sub(antecedent)
                                                                           Try
                                                                               ' Rethrowing here moves the outcome onto t. A fault
                                                                               ' becomes a nested AggregateException, and the
                                                                               ' OperationCanceledException carries ct rather than
                                                                               ' the continuation's own token, so t ends Faulted
                                                                               ' rather than Canceled. That is why the code after
                                                                               ' ShowDialog checks only for Faulted and searches
                                                                               ' the flattened inner exceptions for a cancel.
                                                                               If antecedent.IsFaulted Then Throw antecedent.Exception
                                                                               If antecedent.IsCanceled Then Throw New OperationCanceledException(ct)
                                                                               ''= Reopen the application using the new name.

                                                                               viewModel.ReOpen()
                                                                           Finally
                                                                               ' This Finally runs on success and failure alike;
                                                                               ' closing the dialog here is what makes ShowDialog
                                                                               ' return.
                                                                               AdminViewModel.Instance.DataService.UnregisterProgressHandler()
                                                                               pd.CancellationSource = Nothing
                                                                               CloseDialog(pd)
                                                                           End Try
                                                                       End Sub,
                                                      CancellationToken.None,
                                                      TaskContinuationOptions.None, TaskScheduler.FromCurrentSynchronizationContext
                                                      )

                    Try
                        pd.ShowDialog(Me)
                        ' Faulted covers both a user cancel and a real error. In both cases the
                        ' model is invalidated and marked modified so it still counts as unsaved,
                        ' and only a real error is shown, as the first inner message followed by
                        ' ex.Source.
                        If t.Status = TaskStatus.Faulted Then
                            viewModel.Invalidate()
                            Dim ex = t.Exception.Flatten()
                            If ex.InnerExceptions.OfType(Of OperationCanceledException).Any Then
                                viewModel.SetModified()
                            Else
                                MessageBox.Show(ex.InnerException.Message & vbCrLf & ex.Source, "Save Application", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                                viewModel.SetModified()
                            End If
                        End If
                    Finally
                        If t IsNot Nothing Then
                            t.Dispose()
                        End If
                    End Try
                End Using
            End Using
        Catch ex As Exception
            '= validation fails or user cancel
            viewModel.Invalidate()
            _Logger.LogError(ex, "[{name}] Error saving application", NameOf(OnSaveApplication))
            MessageBox.Show("The following error occurred trying to save changes to '" & viewModel.FileName & "':" & vbCrLf & vbCrLf & ex.Message, "Save Application", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Moves the current application to a new file. It asks for the target, refuses when the
    ''' existing data file is in use, saves a full copy in move mode, then deletes the original.
    ''' OnSaveApplicationAs throws in move mode on a validation failure, a save error or a cancel,
    ''' so each of these lands in the Catch before DeleteApplication and the original file is kept.
    ''' </summary>
    Private Sub OnMoveApplication()
        Try
            Using dlg As New SaveApplicationAsDialog(True)
                If dlg.ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then
                    Return
                End If
                ' Read before saving, because OnSaveApplicationAs sets FileName on a new model and
                ' reopens the model afterwards.
                Dim isNewApp As Boolean = AdminViewModel.Instance.CurrentApplication.IsNew
                Dim initialFileName As String = AdminViewModel.Instance.CurrentApplication.FileName

                If Not isNewApp Then
                    '= Only check for files already in use if not brand new.
                    Dim dataPostFix As String = If(initialFileName.EndsWith("6", StringComparison.InvariantCultureIgnoreCase), "6", "")
                    If IO.Path.ChangeExtension(initialFileName, String.Format(".QWD{0}", dataPostFix)).IsFileInUse Then
                        MessageBox.Show("The current application file is in use by another user. " + vbNewLine + initialFileName + vbNewLine + vbNewLine + "Please ensure all users have closed this file before performing the move operation.", "Move Application", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return
                    End If
                End If

                ' Every content flag is passed as True together with moveMode, and the title comes
                ' from the dialog.
                OnSaveApplicationAs(dlg.FileName, dlg.Title, True, True, True, True, True)

                If Not isNewApp Then
                    '= Remove old file
                    AdminViewModel.Instance.DeleteApplication(initialFileName)
                End If

                ' Menu captions are refreshed with the new name; this step and the deletion above
                ' are both skipped when the save throws.
                UpdateMenusItemsWithCurrentFileName()
            End Using
        Catch ex As Exception
            _Logger.LogError(ex, "[{name}], Error moving application.", NameOf(OnMoveApplication))
            MessageBox.Show(ex.Message, "Move Application", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Save As from the menu: the non-move dialog supplies the target, title and which parts to
    ''' copy. Anything the worker overload throws, including the OperationCanceledException it
    ''' raises on a user cancel, is logged and shown here.
    ''' </summary>
    Private Sub OnSaveApplicationAs()
        Try
            Using dlg As New SaveApplicationAsDialog(False)
                If dlg.ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then
                    Return
                End If
                OnSaveApplicationAs(dlg.FileName, dlg.Title, dlg.SaveData, dlg.SaveViews, dlg.SaveLogs, dlg.SaveScript)
                UpdateMenusItemsWithCurrentFileName()
            End Using
        Catch ex As Exception
            _Logger.LogError(ex, "[{name}], Error saving application as.", NameOf(OnMoveApplication))
            MessageBox.Show(ex.Message, "Save Application", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Does the save-as work for both Save As and Move. In move mode an existing model is archived
    ''' with "MOVE" and forced to copy data, views, logs and script whatever was asked; a new model
    ''' keeps the flags as passed and is not archived. Outside move mode, validation and save errors
    ''' are shown here, while a cancel is always thrown to the caller.
    ''' </summary>
    Private Sub OnSaveApplicationAs(filename As String, Optional title As String = Nothing, Optional saveData As Boolean = True, Optional saveViews As Boolean = True, Optional saveLogs As Boolean = True, Optional saveScript As Boolean = True, Optional moveMode As Boolean = False)
        Dim viewModel = GetViewModel()
        If viewModel Is Nothing Then
            Exit Sub
        End If

        If moveMode AndAlso Not viewModel.IsNew Then
            saveData = True
            saveViews = True
            saveLogs = True
            saveScript = True
            viewModel.Archive("MOVE")
        End If

        '= db app name has changed, so connection is probably broken
        Try
            viewModel.Validate()
        Catch ex As Exception
            If moveMode Then
                Throw
            End If
            MessageBox.Show(ex.Message, "Save Application As...", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try

        ' Only a new model takes the target name before saving; an existing one keeps its
        ' FileName, and the target travels only as the SaveAsAsync argument.
        If viewModel.IsNew Then viewModel.FileName = filename

        viewModel.LogFile = System.IO.Path.GetFileName(Utils.ChangeFileExtension(filename, ".LOG"))

        Using pd = New ProgressDialog()
            Using cts = New CancellationTokenSource()
                Dim ct = cts.Token

                pd.CancellationSource = cts

                AdminViewModel.Instance.DataService.RegisterProgressHandler(pd)
                ' SaveAsAsync takes its flags in a different order from this method (moveMode,
                ' views, logs, script, data), so keep them aligned when editing either signature.
                ' The continuation closes the dialog in the same way as in OnSaveApplication.
                Dim t = viewModel.SaveAsAsync(filename, title, moveMode, saveViews, saveLogs, saveScript, saveData, ct).ContinueWith(Sub(antecedent)
                                                                                                                                          Try
                                                                                                                                              If antecedent.IsFaulted Then Throw antecedent.Exception
                                                                                                                                              If antecedent.IsCanceled Then Throw New OperationCanceledException(ct)
                                                                                                                                              ''= Reopen the application using the new name.

                                                                                                                                              viewModel.ReOpen()
                                                                                                                                          Finally
                                                                                                                                              AdminViewModel.Instance.DataService.UnregisterProgressHandler()
                                                                                                                                              pd.CancellationSource = Nothing
                                                                                                                                              CloseDialog(pd)
                                                                                                                                          End Try
                                                                                                                                      End Sub,
                                                     CancellationToken.None,
                                                     TaskContinuationOptions.None, TaskScheduler.FromCurrentSynchronizationContext
                                                     )

                Try
                    pd.ShowDialog(Me)
                    ' After a fault the model is invalidated and marked modified. Then a cancel is
                    ' rethrown as a new OperationCanceledException, and a move error is rethrown
                    ' so OnMoveApplication skips deleting the original. Any other error is shown
                    ' here and the method returns normally.
                    If t.Status = TaskStatus.Faulted Then
                        Dim ex = t.Exception.Flatten()
                        Dim operationCanceled = ex.InnerExceptions.OfType(Of OperationCanceledException).Any
                        '= something went wrong, so invalidate the current application reference
                        viewModel.Invalidate()

                        '= in any case since we are overwriting target, nothing will be left on disk after a move
                        viewModel.SetModified()

                        If operationCanceled Then
                            '= reraise the operation canceled exception
                            Throw New OperationCanceledException("Operation canceled by user", ct)
                        ElseIf moveMode AndAlso Not operationCanceled Then
                            '= cleanup in move scenario only
                            Throw ex.InnerException
                        Else
                            MessageBox.Show(ex.InnerException.Message, "Save Application As...", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        End If
                    End If
                Finally
                    If t IsNot Nothing Then
                        t.Dispose()
                    End If
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Saves only the schema of the current application to filename, using the same task,
    ''' continuation and ProgressDialog steps as OnSaveApplication. It registers no progress handler
    ''' and leaves FileName and LogFile untouched. Validation and save errors are shown in a message
    ''' box, and a cancel passes silently.
    ''' </summary>
    Private Sub OnSaveApplicationSchemaAs(ByVal filename As String)
        Dim viewModel = GetViewModel()
        If viewModel Is Nothing Then
            Exit Sub
        End If

        '= db app name has changed, so connection is probably broken
        Try
            viewModel.Validate()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try

        Using pd = New ProgressDialog()
            Using cts = New CancellationTokenSource()
                Dim ct = cts.Token

                pd.CancellationSource = cts

                Dim t = viewModel.SaveSchemaAsAsync(filename, ct).ContinueWith(Sub(antecedent)
                                                                                   Try
                                                                                       If antecedent.IsFaulted Then Throw antecedent.Exception
                                                                                       If antecedent.IsCanceled Then Throw New OperationCanceledException(ct)
                                                                                       viewModel.ReOpen()
                                                                                   Finally
                                                                                       pd.CancellationSource = Nothing
                                                                                       CloseDialog(pd)
                                                                                   End Try
                                                                               End Sub,
                                                 CancellationToken.None,
                                                 TaskContinuationOptions.None, TaskScheduler.FromCurrentSynchronizationContext
                                                 )

                Try
                    pd.ShowDialog(Me)
                    If t.Status = TaskStatus.Faulted Then
                        Dim ex = t.Exception.Flatten()
                        Dim operationCanceled = ex.InnerExceptions.OfType(Of OperationCanceledException).Any
                        '= something went wrong, so invalidate the current application reference
                        viewModel.Invalidate()

                        '= in any case since we are overwriting target, nothing will be left on disk after a move
                        viewModel.SetModified()

                        If Not operationCanceled Then
                            MessageBox.Show(ex.InnerException.Message, "Save Application Schema As...", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        End If
                    End If
                Finally
                    If t IsNot Nothing Then
                        t.Dispose()
                    End If
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Delegate type used to marshal CloseDialog back onto this form's thread.
    ''' </summary>
    Private Delegate Sub CloseDialogDelegate(dialog As Form)
    ''' <summary>
    ''' Closes and disposes a dialog from any thread; off the UI thread it re-enters itself through
    ''' Me.Invoke, which waits until the UI thread has run it. A ProgressDialog first has its
    ''' CancellationSource cleared. A Nothing argument is ignored.
    ''' </summary>
    Private Sub CloseDialog(ByVal dialog As Form)
        If dialog Is Nothing Then Return
        If dialog.InvokeRequired Then
            Dim d As New CloseDialogDelegate(AddressOf CloseDialog)
            Me.Invoke(d, New Object() {dialog})
        Else
            If TypeOf dialog Is ProgressDialog Then
                CType(dialog, ProgressDialog).CancellationSource = Nothing
            End If

            dialog.Close()
            dialog.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Saves every application tab by selecting it, which through
    ''' TabControlEx1_SelectedIndexChanged makes its model current, and then calling
    ''' OnSaveApplication, which saves only the current model. Unchanged applications are saved as
    ''' well, and each save brings its own prompts and progress dialog.
    ''' </summary>
    Private Sub OnSaveAllApplications()
        For Each p In Me.TabControlEx1.TabPages
            If TypeOf p Is ApplicationTabView Then
                Me.TabControlEx1.SelectedTab = p
                OnSaveApplication()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Creates a tab bound to the model, selects it, and subscribes to DirtyStateChanged so menu
    ''' states follow edits; RemoveView removes that subscription.
    ''' </summary>
    Public Sub AddView(ByVal model As ApplicationViewModel)
        Dim view As New ApplicationTabView
        view.ViewModel = model
        Me.TabControlEx1.TabPages.Add(view)
        Me.TabControlEx1.SelectedTab = view

        AddHandler model.DirtyStateChanged, AddressOf OnViewModelDirtyStateChanged
    End Sub

    Private Sub OnViewModelDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs)
        UpdateWorkspace()
    End Sub

    ''' <summary>
    ''' Finds the tab whose ViewModel is this exact instance (reference equality), unsubscribes from
    ''' the model even when no tab is found, and closes the tab through TabControlEx1.CloseTab when
    ''' one is.
    ''' </summary>
    Public Sub RemoveView(ByVal model As ApplicationViewModel)
        Dim tp As TabPage = Nothing
        For Each p In Me.TabControlEx1.TabPages
            If TypeOf p Is ApplicationTabView Then
                If CType(p, ApplicationTabView).ViewModel Is model Then
                    tp = p
                    Exit For
                End If
            End If
        Next

        If model IsNot Nothing Then RemoveHandler model.DirtyStateChanged, AddressOf OnViewModelDirtyStateChanged

        If tp IsNot Nothing Then
            Me.TabControlEx1.CloseTab(tp)
        End If
    End Sub

    ''' <summary>
    ''' Single access point to the current application; the save methods go through it, so whichever
    ''' model is current is the one that gets saved.
    ''' </summary>
    Public Function GetViewModel() As ApplicationViewModel
        Return AdminViewModel.Instance.CurrentApplication
    End Function

    Private Sub SaveToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripButton.Click, SaveApplicationToolStripMenuItem.Click
        OnSaveApplication()
    End Sub

    Private Sub SaveApplicationAsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveApplicationAsToolStripMenuItem.Click
        OnSaveApplicationAs()
    End Sub

    ''' <summary>
    ''' Saves the model passed as the worker's argument, on the background worker's thread.
    ''' </summary>
    Private Sub SaveBackgroundWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles SaveBackgroundWorker.DoWork
        Dim v As ApplicationViewModel = CType(e.Argument, ApplicationViewModel)
        v.Save(True)
    End Sub

    Private Sub SaveBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles SaveBackgroundWorker.RunWorkerCompleted
        ProgressDialog.Close()
    End Sub

    Private Sub SaveAllToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveAllToolStripButton.Click
        OnSaveAllApplications()
    End Sub

    Private Sub SaveAllApplicationsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveAllApplicationsToolStripMenuItem.Click
        OnSaveAllApplications()
    End Sub

    ''' <summary>
    ''' Asks about unsaved changes and closes the model if that is allowed. CancelCloseAfterSave is
    ''' read after the prompt, so anything during the save that sets it to True keeps the
    ''' application open. The tab page itself is not touched here.
    ''' </summary>
    Private Sub CloseApplicationView(ByVal tabView As ApplicationTabView)
        If tabView Is Nothing Then Return
        With tabView
            '= Insures we reset this state if canceled
            .ViewModel.CancelCloseAfterSave = False
            '= confirm if the current application has changes
            If ConfirmSaveViewModelChanges(.ViewModel) AndAlso Not .ViewModel.CancelCloseAfterSave Then
                .ViewModel.Close()
            End If
        End With
    End Sub
    Private Sub CloseApplicationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseApplicationToolStripMenuItem.Click
        ' Only application tabs can be closed this way; on the begin tab the command does nothing.
        If TypeOf Me.TabControlEx1.SelectedTab IsNot ApplicationTabView Then Return
        CloseApplicationView(CType(Me.TabControlEx1.SelectedTab, ApplicationTabView))
    End Sub

    Private Sub CloseAllApplicationsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseAllApplicationsToolStripMenuItem.Click
        ' A copy, as .NET's TabPages enumerator gives: closing removes the page (Mono's enumerator would skip the next one).
        For Each p In Me.TabControlEx1.TabPages.Cast(Of TabPage)().ToList()
            If TypeOf p Is ApplicationTabView Then
                '= confirm if the current application has changes
                CloseApplicationView(CType(p, ApplicationTabView))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Keeps AdminViewModel.Instance.CurrentApplication in step with the selected tab. When that
    ''' assignment raises CurrentApplicationChanged, OnCurrentApplicationChanged selects this same
    ''' tab again, which leaves the index unchanged, so the two handlers do not loop. The begin tab
    ''' only changes the status label.
    ''' </summary>
    Private Sub TabControlEx1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControlEx1.SelectedIndexChanged
        If Me.TabControlEx1.SelectedTab Is Nothing Then Return
        If Me.TabControlEx1.SelectedTab Is Me.BeginTabPage Then
            Me.CurrentAppToolStripStatusLabel.Text = "Begin"
            Exit Sub
        End If
        If TypeOf Me.TabControlEx1.SelectedTab Is ApplicationTabView Then
            AdminViewModel.Instance.CurrentApplication = (CType(Me.TabControlEx1.SelectedTab, ApplicationTabView)).ViewModel
        End If
    End Sub
    ''' <summary>
    ''' Runs once a tab has been removed: closes its model and disposes the page unless it is
    ''' already disposed.
    ''' </summary>
    Private Sub TabControlEx1_TabClosed(ByVal sender As System.Object, ByVal e As TabClosedEventArgs) Handles TabControlEx1.TabClosed
        If TypeOf e.TabPage Is ApplicationTabView Then
            CType(e.TabPage, ApplicationTabView).ViewModel.Close()
            If Not e.TabPage.IsDisposed Then e.TabPage.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Prompts before an application tab closes. No prompt is shown while the model's Closing flag
    ''' is set; otherwise the close is cancelled by Cancel, by a save that leaves the model invalid,
    ''' or by CancelCloseAfterSave being set during the save.
    ''' </summary>
    Private Sub TabControlEx1_TabClosing(ByVal sender As System.Object, ByVal e As TabClosingEventArgs) Handles TabControlEx1.TabClosing
        If TypeOf e.TabPage Is ApplicationTabView Then
            With CType(e.TabPage, ApplicationTabView)

                If Not .ViewModel.Closing Then
                    '= Insures we reset this state if canceled
                    .ViewModel.CancelCloseAfterSave = False
                    '= confirm if the current application has changes
                    If Not ConfirmSaveViewModelChanges(.ViewModel) OrElse .ViewModel.CancelCloseAfterSave Then
                        e.Cancel = True
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Acts on the current application; UpdateWorkspace enables this item only while one is open.
    ''' </summary>
    Private Sub FilePackApplicationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilePackApplicationToolStripMenuItem.Click
        AdminViewModel.Instance.CurrentApplication.FilePack()
    End Sub

    ''' <summary>
    ''' Mirrors the Applications collection into tabs using only the first item of NewItems or
    ''' OldItems; Replace, Move and Reset notifications are ignored.
    ''' </summary>
    Private Sub OnApplicationsCollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        Select Case e.Action
            Case Collections.Specialized.NotifyCollectionChangedAction.Add
                AddView(CType(e.NewItems(0), ApplicationViewModel))
            Case Collections.Specialized.NotifyCollectionChangedAction.Remove
                RemoveView(CType(e.OldItems(0), ApplicationViewModel))
        End Select
    End Sub

    Private Sub ViewApplicationsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ViewApplicationsToolStripMenuItem.Click
        Using dlg As New ViewApplicationsDialog
            dlg.ShowDialog(Me)
        End Using
    End Sub

    Private Sub CloneApplicationToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloneApplicationToolStripMenuItem.Click
        AdminViewModel.Instance.ShowCloneDialog()
    End Sub

    ''' <summary>
    ''' Selects the tab of the new current application if there is one, shows its FileName in the
    ''' status bar, and refreshes menu states and captions. It also binds the undo panel to the
    ''' application's UndoEngine, or to Nothing when no application is current.
    ''' </summary>
    Private Sub OnCurrentApplicationChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        For Each p In Me.TabControlEx1.TabPages
            If TypeOf p Is ApplicationTabView AndAlso CType(p, ApplicationTabView).ViewModel Is AdminViewModel.Instance.CurrentApplication Then
                Me.TabControlEx1.SelectedTab = p
                Exit For
            End If
        Next
        If TypeOf Me.TabControlEx1.SelectedTab Is ApplicationTabView Then
            Me.CurrentAppToolStripStatusLabel.Text = CType(Me.TabControlEx1.SelectedTab, ApplicationTabView).ViewModel.FileName
        End If
        UpdateWorkspace()
        UpdateMenusItemsWithCurrentFileName()

        AdminViewModel.Instance.UndoDialog.DataBind(AdminViewModel.Instance.CurrentApplication?.UndoEngine)
    End Sub

#Region " Recent applications / file history "
    ''' <summary>
    ''' Puts the current application's Name, not its file name, into the captions: for Name "Plant"
    ''' the items read "Save Plant", "File Pack Plant..." and "Open Plant in QW Workstation". With
    ''' no application, the generic captions come back.
    ''' </summary>
    Private Sub UpdateMenusItemsWithCurrentFileName()
        If AdminViewModel.Instance.CurrentApplication Is Nothing Then
            Me.SaveApplicationToolStripMenuItem.Text = "Save Application"
            Me.SaveToolStripButton.ToolTipText = "Save Application"
            Me.FilePackApplicationToolStripMenuItem.Text = "File Pack Application..."
            Me.CloseApplicationToolStripMenuItem.Text = "Close Application"
            Me.DeleteApplicationToolStripMenuItem.Text = "Delete Application"
            Me.OpenInQWWorkstationToolStripMenuItem.Text = "Open Application in QW Workstation"
        Else
            Me.SaveApplicationToolStripMenuItem.Text = "Save" & " " & AdminViewModel.Instance.CurrentApplication.Name
            Me.SaveToolStripButton.ToolTipText = "Save" & " " & AdminViewModel.Instance.CurrentApplication.Name
            Me.FilePackApplicationToolStripMenuItem.Text = "File Pack" & " " & AdminViewModel.Instance.CurrentApplication.Name & "..."
            Me.CloseApplicationToolStripMenuItem.Text = "Close" & " " & AdminViewModel.Instance.CurrentApplication.Name
            Me.DeleteApplicationToolStripMenuItem.Text = "Delete" & " " & AdminViewModel.Instance.CurrentApplication.Name
            Me.OpenInQWWorkstationToolStripMenuItem.Text = "Open " & AdminViewModel.Instance.CurrentApplication.Name & " " & "in QW Workstation"

        End If
    End Sub
#End Region

    ''' <summary>
    ''' Maps the clicked item back to a path by its position in the submenu, which equals its
    ''' RecentFiles index because UpdateRecentFilesMenuItem inserts item i at position i. Opening
    ''' errors are shown but not logged.
    ''' </summary>
    Private Sub OnRecentFileItemClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer = Me.RecentApplicationsToolStripMenuItem.DropDownItems.IndexOf(CType(sender, ToolStripItem))
        Dim fileName As String = AdminViewModel.Instance.Settings.RecentFiles.Item(index)

        Try
            AdminViewModel.Instance.OpenApplication(fileName)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return
        End Try
    End Sub

    Private Sub ApplicationPropertiesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ApplicationPropertiesToolStripMenuItem.Click
        If AdminViewModel.Instance.CurrentApplication Is Nothing Then Return
        Using dlg As New ApplicationPropertiesDialog()
            dlg.ViewModel = AdminViewModel.Instance.CurrentApplication
            dlg.ShowDialog(Me)
        End Using
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Using dlg As New AboutDialog()
            dlg.ShowDialog(Me)
        End Using
    End Sub

    Private Sub CloneApplicationToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloneApplicationToolStripButton.Click
        AdminViewModel.Instance.ShowCloneDialog()
    End Sub

    Private Sub OnlineHelpToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnlineHelpToolStripButton.Click
        AdminViewModel.Instance.ShowHelp("Video Tutorials")
    End Sub

    Private Sub WindowToolStripMenuItem_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WindowToolStripMenuItem.DropDownOpening
        Dim mi As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

        Dim lst As New List(Of ToolStripMenuItem)
        For Each p As TabPage In Me.TabControlEx1.TabPages
            Dim childMenuItem As New ToolStripMenuItem(p.Text)
            childMenuItem.Tag = p
            AddHandler childMenuItem.Click, AddressOf OnWindowToolstripItemClick
            If Me.TabControlEx1.SelectedTab Is p Then
                '= the currently selected MDI child, have to add it at the beginning
                lst.Insert(0, New ToolStripMenuItem(p.Text))
            Else
                lst.Add(childMenuItem)
            End If
        Next
    End Sub

    Private Sub OnWindowToolstripItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Throw New NotImplementedException
    End Sub

    ''' <summary>
    ''' The file prompt starts in Settings.LastDirectory; an empty answer or no current application
    ''' ends the command before any save.
    ''' </summary>
    Private Sub SaveApplicationSchemaAsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveApplicationSchemaAsToolStripMenuItem.Click
        Dim fileName As String = Utils.GetSaveFileName(Me, "Save Application", "", AdminViewModel.Instance.Settings.LastDirectory)
        If String.IsNullOrEmpty(fileName) Then Return
        If GetViewModel() Is Nothing Then Exit Sub
        OnSaveApplicationSchemaAs(fileName)
    End Sub

    ''' <summary>
    ''' Passes QW6.EXE, the current application's file name, the install path and the Open verb to
    ''' Utils.StartProcess.
    ''' </summary>
    Private Sub OpenInQWWorkstationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenInQWWorkstationToolStripMenuItem.Click
        If AdminViewModel.Instance.CurrentApplication Is Nothing Then Exit Sub
        Utils.StartProcess("QW6.EXE", AdminViewModel.Instance.CurrentApplication.FileName, Utils.GetInstallPath, "Open")
    End Sub

    ''' <summary>
    ''' The dialog opens with archive and delete-application checked and delete-data unchecked.
    ''' Archiving, if still checked, runs first; deleting the application takes precedence over
    ''' deleting only its data, so at most one of the two runs.
    ''' </summary>
    Private Sub DeleteApplicationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteApplicationToolStripMenuItem.Click
        If GetViewModel() Is Nothing Then Return

        Using dlg As New DeleteApplicationDialog()
            dlg.Text = "Delete Application"
            dlg.ArchiveApplication = True
            dlg.DeleteApplicationData = False
            dlg.DeleteApplication = True
            If dlg.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Return
            If dlg.ArchiveApplication Then
                '= Perform back up before deleting the application
                AdminViewModel.Instance.CurrentApplication.Archive("Delete")
            End If
            If dlg.DeleteApplication Then
                AdminViewModel.Instance.CurrentApplication.Delete()
            ElseIf dlg.DeleteApplicationData Then
                AdminViewModel.Instance.CurrentApplication.DeleteData()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Renaming is refused for unsaved new models. With unsaved changes it also needs a Yes on a
    ''' warning whose default button is No, and only then is RenameDialog shown.
    ''' </summary>
    Private Sub RenameApplicationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RenameApplicationToolStripMenuItem.Click
        If AdminViewModel.Instance.CurrentApplication Is Nothing Then Return
        If AdminViewModel.Instance.CurrentApplication.IsNew Then
            MessageBox.Show("The current application is unsaved. Renaming is only available for saved applications.", "Rename Application", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If AdminViewModel.Instance.CurrentApplication.IsChanged AndAlso MessageBox.Show("There are unsaved changes for this application. If you continue, the changes will be lost. Are you sure you want to proceed?", "Rename Application", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
            Exit Sub
        End If
        Using dlg As New RenameDialog()
            dlg.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' After a Yes the application is reopened from its last saved state, dropping unsaved changes;
    ''' No is the default button.
    ''' </summary>
    Private Sub ReloadCurrentApplicationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReloadCurrentApplicationToolStripMenuItem.Click
        If AdminViewModel.Instance.CurrentApplication Is Nothing Then Return
        If MessageBox.Show("Are you sure you want to reload the current Application from the last saved state? Any changes made to the current Application will be lost.", "Reload Application", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            AdminViewModel.Instance.CurrentApplication.ReOpen()
        End If
    End Sub

    ''' <summary>
    ''' Updates the status bar when a FileName change is reported, with the property name matched
    ''' case-insensitively; the sender is cast to ApplicationViewModel.
    ''' </summary>
    Private Sub OnCurrentApplicationPropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        If e.PropertyName.Equals("FileName", StringComparison.InvariantCultureIgnoreCase) Then
            CurrentAppToolStripStatusLabel.Text = CType(sender, ApplicationViewModel).FileName
        End If
    End Sub

    Private Sub OnRecentFilesListChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        UpdateRecentFilesMenuItem()
    End Sub

    Private Sub RestoreApplicationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RestoreApplicationToolStripMenuItem.Click
        Using dlg As New RestoreApplicationDialog()
            dlg.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Same dialog and logic as Delete, but opened with delete-data checked and delete-application
    ''' unchecked, and with archiving tagged "Clear". If the user checks delete-application, it
    ''' still wins over delete-data.
    ''' </summary>
    Private Sub ClearApplicationDataToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ClearApplicationDataToolStripMenuItem.Click
        If GetViewModel() Is Nothing Then Return

        Using dlg As New DeleteApplicationDialog()
            dlg.Text = "Clear Application Data"
            dlg.ArchiveApplication = True
            dlg.DeleteApplicationData = True
            dlg.DeleteApplication = False

            If dlg.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Return

            If dlg.ArchiveApplication Then
                '= Perform back up before deleting the application
                AdminViewModel.Instance.CurrentApplication.Archive("Clear")
            End If
            If dlg.DeleteApplication Then
                AdminViewModel.Instance.CurrentApplication.Delete()
            ElseIf dlg.DeleteApplicationData Then
                AdminViewModel.Instance.CurrentApplication.DeleteData()
            End If
        End Using

    End Sub

    ''' <summary>
    ''' The checked state is flipped first and ShowHideUndoPanel sets it to the same value. The undo
    ''' dialog is then rebound to the current application's UndoEngine, or to Nothing when none is
    ''' open.
    ''' </summary>
    Private Sub UndoListToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles UndoListToolStripMenuItem.Click
        With CType(sender, ToolStripMenuItem)
            .Checked = Not .Checked
            ShowHideUndoPanel(.Checked)
        End With
        If AdminViewModel.Instance.CurrentApplication IsNot Nothing Then
            AdminViewModel.Instance.UndoDialog.DataBind(AdminViewModel.Instance.CurrentApplication.UndoEngine)
        Else
            AdminViewModel.Instance.UndoDialog.DataBind(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Keeps the panel collapse, the dialog visibility and the menu check mark together, so callers
    ''' other than the menu item, such as OnUndoFormClosing, leave the check mark correct.
    ''' </summary>
    Private Sub ShowHideUndoPanel(value As Boolean)
        If value Then
            Me.SplitContainer1.Panel2Collapsed = False
            AdminViewModel.Instance.UndoDialog.Visible = True
            Me.UndoListToolStripMenuItem.Checked = True
        Else
            Me.SplitContainer1.Panel2Collapsed = True
            AdminViewModel.Instance.UndoDialog.Visible = False
            Me.UndoListToolStripMenuItem.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' A user closing the docked undo dialog only hides the panel; the close is cancelled so the
    ''' shared dialog instance stays usable. Closes for any other reason go ahead.
    ''' </summary>
    Private Sub OnUndoFormClosing(sender As Object, e As FormClosingEventArgs)
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            ShowHideUndoPanel(False)
        End If
    End Sub

    Private Sub BackupApplicationToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BackupApplicationToolStripMenuItem.Click
        Using dlg As New BackupApplicationDialog()
            dlg.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' True only for Yes; No is the default button.
    ''' </summary>
    Private Function ConfirmSaveUpgrade() As Boolean
        Return MessageBox.Show(My.Resources.labels.ConfirmSaveUpgradeMessage, My.Application.Info.Title, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes
    End Function

    ''' <summary>
    ''' Raised from MyBase.OnFormClosing in the override above, so it runs only after every unsaved
    ''' application has been handled and the window placement stored.
    ''' </summary>
    Private Sub MainForm2_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        AdminViewModel.Instance.CloseAllWindows()
    End Sub

#Region " Current user and awareness"
    ''' <summary>
    ''' Shows "Sign In" when nobody is signed in; otherwise it shows the user's FullName, with "
    ''' (recovery)" appended for a recovery account. Log-out, profile and password items are enabled
    ''' only while a user is present.
    ''' </summary>
    Private Sub RefreshCurrentUser()
        If AdminViewModel.Instance.CurrentUser Is Nothing Then
            Me.CurrentUserToolStripMenuItem.Text = "Sign In"
            Me.LogOutToolStripMenuItem.Enabled = False
            Me.ViewProfileToolStripMenuItem.Enabled = False
            Me.ChangePasswordToolStripMenuItem.Enabled = False
        Else
            Me.CurrentUserToolStripMenuItem.Text = AdminViewModel.Instance.CurrentUser.FullName
            If AdminViewModel.Instance.CurrentUser.IsRecovery Then
                Me.CurrentUserToolStripMenuItem.Text = Me.CurrentUserToolStripMenuItem.Text & " " & "(recovery)"
            End If
            Me.LogOutToolStripMenuItem.Enabled = True

            Me.ViewProfileToolStripMenuItem.Enabled = True
            Me.ChangePasswordToolStripMenuItem.Enabled = True
        End If
    End Sub

    Private Sub OnCurrentUserChanged(ByVal sender As Object, ByVal e As EventArgs)
        RefreshCurrentUser()
    End Sub

    ''' <summary>
    ''' The admin sign-in check runs after Login and can close the form if it fails.
    ''' </summary>
    Private Sub LoginToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LoginToolStripMenuItem.Click
        AdminViewModel.Instance.Login()
        EnsureLoggedOnAsAdminUserIfNeeded()
    End Sub

    Private Sub LogOutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LogOutToolStripMenuItem.Click
        LogoutCurrentUser()
    End Sub

    Public Sub LogoutCurrentUser()
        AdminViewModel.Instance.Logout()
        EnsureLoggedOnAsAdminUserIfNeeded()
    End Sub

    ''' <summary>
    ''' Hides the form while AdminViewModel checks for an admin sign-in. On failure the form is
    ''' closed; if that close was cancelled, for example by Cancel on a save prompt in
    ''' OnFormClosing, the form is not disposed and is shown again. On success the begin view menu
    ''' is refreshed.
    ''' </summary>
    Private Sub EnsureLoggedOnAsAdminUserIfNeeded()
        Me.Visible = False
        If Not AdminViewModel.Instance.EnsureLoggedOnAsAdminUserIfNeeded() Then
            Me.Close()
            If Not Me.IsDisposed Then Me.Visible = True
        Else
            Me.BeginView1.RefreshMenu()
            Me.Visible = True
        End If
    End Sub

    Private Sub ViewProfileToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ViewProfileToolStripMenuItem.Click
        AdminViewModel.Instance.ShowUserProfileDialog(Me)
    End Sub

    ''' <summary>
    ''' Returns whether closing may proceed: True for an unchanged model or a No answer, and False
    ''' for Cancel. For Yes the model is made current and saved, and its IsValid decides, so a
    ''' failed or declined save keeps it open.
    ''' </summary>
    Private Function ConfirmSaveViewModelChanges(ByVal v As ApplicationViewModel) As Boolean
        If v.IsChanged Then
            Dim dr As DialogResult = MessageBox.Show("Save changes to this Application?", "", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            If dr = Windows.Forms.DialogResult.Yes Then
                AdminViewModel.Instance.CurrentApplication = v
                OnSaveApplication()
                Return GetViewModel().IsValid
            ElseIf dr = Windows.Forms.DialogResult.No Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function

#End Region


    ''' <summary>
    ''' The confirmation appears only when ChangePassword returns True.
    ''' </summary>
    Private Sub ChangePasswordToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ChangePasswordToolStripMenuItem.Click
        If AdminViewModel.Instance.ChangePassword(Me) Then
            MessageBox.Show("Password changed successfully.", "Change Password", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Opens the license registration UI with this window's handle and reports a connection failure
    ''' with the translated error code and message. On lsrv_ok it downloads the configuration, and
    ''' if that returns True the user is logged out and the admin sign-in check runs again.
    ''' </summary>
    Private Sub EnterReviewLicenseInformationToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles EnterReviewLicenseInformationToolStripMenuItem.Click
        Try
            With AdminViewModel.Instance
                Dim result As Integer = DirectCast(.License, QWlicense60._License).ShowRegister(Me.Handle.ToInt32)
                If Not .License.Connected Then
                    MessageBox.Show("Unexpected error occurred connecting to license server. Error " & COM_to_API_License_Result(.License.LastError) & " " & .License.LastErrorMessage, "QW6Admin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If
                If result = Lorvilor.QualityWindow.SecurityDomain.lsResults.lsrv_ok Then
                    If New PELTENOR.LegacyCOM.Interop.QWLicense60.LicenseWrapper(.License).DownloadConfigFromLicenseServer Then
                        AdminViewModel.Instance.Logout()
                        EnsureLoggedOnAsAdminUserIfNeeded()
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message, "QW6Admin", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub


    ''' <summary>
    ''' Uses the same guards as Rename: only saved applications qualify, and unsaved changes need a
    ''' Yes on a warning whose default is No before RefreshApplicationDialog is shown.
    ''' </summary>
    Private Sub CleanApplicationToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CleanApplicationToolStripMenuItem.Click
        If AdminViewModel.Instance.CurrentApplication Is Nothing Then Return
        If AdminViewModel.Instance.CurrentApplication.IsNew Then
            MessageBox.Show("The current application is unsaved. Refresh is only available for saved applications.", "Refresh Application", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If AdminViewModel.Instance.CurrentApplication.IsChanged AndAlso MessageBox.Show("There are unsaved changes for this application. If you continue, the changes will be lost. Are you sure you want to proceed?", "Refresh Application", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
            Exit Sub
        End If
        Using dlg As New RefreshApplicationDialog()
            dlg.ShowDialog(Me)
        End Using
    End Sub

    Private Sub ContentsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ContentsToolStripMenuItem.Click
        AdminViewModel.Instance.ShowHelp("Video Tutorials")
    End Sub


    Private Sub FAQsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FAQsToolStripMenuItem.Click
        AdminViewModel.Instance.ShowHelp("FAQ")
    End Sub

    Private Sub ArticlesAndDocumentsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ArticlesAndDocumentsToolStripMenuItem.Click
        AdminViewModel.Instance.ShowHelp("Articles")
    End Sub

    Private Sub MoveApplicationToolStripMeuItem_Click(sender As Object, e As EventArgs)
        OnMoveApplication()
    End Sub

    ''' <summary>
    ''' Shows the settings dialog modally, then refreshes the begin view's menu once it has closed.
    ''' </summary>
    Private Sub SettingsToolStripMenuItem_Click()
        Using mydialog = New SettingsDialog()
            mydialog.ShowDialog(Me)
        End Using

        BeginView1.RefreshMenu()
    End Sub
End Class
