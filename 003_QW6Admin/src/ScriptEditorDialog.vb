' Wraps the ScriptEditor1 control in a dialog, forwarding each menu command to one of its methods
' and exposing two of its settings as properties. The shared constructor initializes the module
' once, before any dialog is built. ScriptEditorDialog_Load hides menu items based on
' EditCurrentApplicationScriptOnly and the rights checks on AdminViewModel.Instance, so that
' property must be set before it runs. The title follows the editor's file name through
' FileNameChanged.
Imports Syncfusion.WinForms.Controls
Imports PELTENOR.UI.WinForms.Infrastructure

Public Class ScriptEditorDialog
    Inherits SfForm

    ''' <summary>
    ''' A shared constructor runs at most once per type and before the first instance is created, so
    ''' module initialization always comes before any dialog construction.
    ''' </summary>
    Shared Sub New()
        ModuleInitializer.Initialize()
    End Sub

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Runs after InitializeComponent so the designer-created controls already exist when the
        ' runtime style is applied.
        ModuleInitializer.SetFormRuntimeStyle(Me)
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' The value is stored only on ScriptEditor1; the form keeps no copy.
    ''' </summary>
    Public Property EditCurrentApplicationScriptOnly As Boolean
        Get
            Return ScriptEditor1.EditCurrentApplicationScriptOnly
        End Get
        Set(value As Boolean)
            ScriptEditor1.EditCurrentApplicationScriptOnly = value
        End Set
    End Property

    ''' <summary>
    ''' Getter and setter are asymmetric: assigning opens that script in the editor, while reading
    ''' returns the model's current file name, which changes if the user later opens or saves
    ''' another script.
    ''' </summary>
    Public Property FileName As String
        Get
            Return ScriptEditor1.ScriptModel.FileName
        End Get
        Set(value As String)
            ScriptEditor1.OpenScript(value)
        End Set
    End Property

    Private Sub OpenGlobalScriptToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenGlobalScriptToolStripMenuItem.Click
        ScriptEditor1.OpenGlobalScript()
    End Sub

    Private Sub NewScriptToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NewScriptToolStripMenuItem.Click
        ScriptEditor1.NewScript()
    End Sub

    Private Sub NewFolderScriptToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NewFolderScriptMenuItem.Click
        ScriptEditor1.NewFolderScript()
    End Sub

    Private Sub OpenFolderScriptToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenFolderScriptToolStripMenuItem.Click
        ScriptEditor1.OpenFolderScript()
    End Sub

    Private Sub OpenScriptToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenScriptToolStripMenuItem.Click
        ScriptEditor1.OpenScript()
    End Sub

    Private Sub SaveScriptToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveScriptToolStripMenuItem.Click
        ScriptEditor1.SaveScript()
    End Sub

    ''' <summary>
    ''' Keeps the window title equal to the script file currently loaded in the editor.
    ''' </summary>
    Private Sub ScriptEditor1_FileNameChanged(sender As Object, e As EventArgs) Handles ScriptEditor1.FileNameChanged
        Me.Text = ScriptEditor1.ScriptModel.FileName
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        ' The dialog closes only when ConfirmChanges returns True; otherwise it stays open with
        ' the edits intact.
        If ScriptEditor1.ConfirmChanges Then
            Me.Close()
        End If
    End Sub

    Private Sub NewAppScriptMenuItem_Click(sender As Object, e As EventArgs)
        ScriptEditor1.NewApplicationScript()
    End Sub

    Private Sub OpenAppScriptMenuItem_Click(sender As Object, e As EventArgs)
        ScriptEditor1.OpenApplicationScript()
    End Sub

    Private Sub ScriptEditorDialog_Load(sender As Object, e As EventArgs)
        ' In application-only mode every item here is hidden, and AndAlso skips the rights checks.
        ' Otherwise, sum-stat, folder and global script items also need configuration-manager
        ' rights, and application script items need app-admin rights.
        ToolStripSeperatorSectionNew.Visible = Not EditCurrentApplicationScriptOnly
        ToolStripSeperatorSectionOpen.Visible = Not EditCurrentApplicationScriptOnly
        OpenSumStatScriptMenuItem.Visible = Not EditCurrentApplicationScriptOnly AndAlso AdminViewModel.Instance.CheckConfigurationManagerRights
        OpenAppScriptMenuItem.Visible = Not EditCurrentApplicationScriptOnly AndAlso AdminViewModel.Instance.CheckAppAdminRights
        NewAppScriptMenuItem.Visible = Not EditCurrentApplicationScriptOnly AndAlso AdminViewModel.Instance.CheckAppAdminRights
        OpenFolderScriptToolStripMenuItem.Visible = Not EditCurrentApplicationScriptOnly AndAlso AdminViewModel.Instance.CheckConfigurationManagerRights
        NewFolderScriptMenuItem.Visible = Not EditCurrentApplicationScriptOnly AndAlso AdminViewModel.Instance.CheckConfigurationManagerRights
        OpenGlobalScriptToolStripMenuItem.Visible = Not EditCurrentApplicationScriptOnly AndAlso AdminViewModel.Instance.CheckConfigurationManagerRights
        NewScriptToolStripMenuItem.Visible = Not EditCurrentApplicationScriptOnly
        OpenScriptToolStripMenuItem.Visible = Not EditCurrentApplicationScriptOnly
    End Sub

    Private Sub OpenSumStatScriptMenuItem_Click(sender As Object, e As EventArgs)
        ScriptEditor1.OpenSumStatScript()
    End Sub

    Private Sub ScriptEditorDialog_FormClosed(sender As Object, e As FormClosedEventArgs)
        ' Lets the shared view model release its script form once this dialog has closed.
        AdminViewModel.Instance.ClearScriptForm()
    End Sub

End Class
