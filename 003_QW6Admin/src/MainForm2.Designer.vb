<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm2
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GradientRenderStyle1 As GradientRenderStyle = New GradientRenderStyle()
        Dim GradientRenderStyle2 As GradientRenderStyle = New GradientRenderStyle()
        Dim GradientRenderStyle3 As GradientRenderStyle = New GradientRenderStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm2))
        Me.EditorsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.CurrentAppToolStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.CurrentUserToolStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SaveBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenApplicationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloneApplicationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewApplicationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ReloadCurrentApplicationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator19 = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveApplicationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveApplicationAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveApplicationSchemaAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveApplicationToolStripMeuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveAllApplicationsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.FilePackApplicationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.CloseApplicationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseAllApplicationsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.OpenInQWWorkstationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteApplicationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearApplicationDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RenameApplicationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CleanApplicationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator()
        Me.RecentApplicationsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ApplicationPropertiesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UndoListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BackupApplicationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RestoreApplicationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.LorvilorSelfHelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FAQsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ArticlesAndDocumentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EmailSupportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.EnterReviewLicenseInformationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.WindowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewApplicationsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CurrentUserToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoginToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LogOutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ViewProfileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.ChangePasswordToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.OpenToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.CloneApplicationToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.SaveToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.NewToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveAllToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.FolderScriptToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator()
        Me.HelpToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.OnlineHelpToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.TabControlEx1 = New QW6Admin.TabControlEx()
        Me.BeginTabPage = New System.Windows.Forms.TabPage()
        Me.SettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.TabControlEx1.SuspendLayout()
        Me.SuspendLayout()
        '
        'EditorsToolStripMenuItem
        '
        Me.EditorsToolStripMenuItem.Name = "EditorsToolStripMenuItem"
        Me.EditorsToolStripMenuItem.Size = New System.Drawing.Size(32, 19)
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(200, 6)
        '
        'StatusStrip1
        '
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CurrentAppToolStripStatusLabel, Me.CurrentUserToolStripStatusLabel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 694)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1008, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'CurrentAppToolStripStatusLabel
        '
        Me.CurrentAppToolStripStatusLabel.Name = "CurrentAppToolStripStatusLabel"
        Me.CurrentAppToolStripStatusLabel.Size = New System.Drawing.Size(993, 17)
        Me.CurrentAppToolStripStatusLabel.Spring = True
        Me.CurrentAppToolStripStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CurrentUserToolStripStatusLabel
        '
        Me.CurrentUserToolStripStatusLabel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CurrentUserToolStripStatusLabel.Name = "CurrentUserToolStripStatusLabel"
        Me.CurrentUserToolStripStatusLabel.Size = New System.Drawing.Size(0, 17)
        '
        'SaveBackgroundWorker
        '
        Me.SaveBackgroundWorker.WorkerReportsProgress = True
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenApplicationToolStripMenuItem, Me.CloneApplicationToolStripMenuItem, Me.NewApplicationToolStripMenuItem, Me.ToolStripSeparator2, Me.ReloadCurrentApplicationToolStripMenuItem, Me.ToolStripSeparator19, Me.SaveApplicationToolStripMenuItem, Me.SaveApplicationAsToolStripMenuItem, Me.SaveApplicationSchemaAsToolStripMenuItem, Me.MoveApplicationToolStripMeuItem, Me.ToolStripSeparator11, Me.SaveAllApplicationsToolStripMenuItem, Me.ToolStripSeparator4, Me.FilePackApplicationToolStripMenuItem, Me.ToolStripSeparator12, Me.CloseApplicationToolStripMenuItem, Me.CloseAllApplicationsToolStripMenuItem, Me.ToolStripSeparator6, Me.OpenInQWWorkstationToolStripMenuItem, Me.DeleteApplicationToolStripMenuItem, Me.ClearApplicationDataToolStripMenuItem, Me.RenameApplicationToolStripMenuItem, Me.CleanApplicationToolStripMenuItem, Me.ToolStripSeparator18, Me.RecentApplicationsToolStripMenuItem, Me.ToolStripSeparator10, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'OpenApplicationToolStripMenuItem
        '
        Me.OpenApplicationToolStripMenuItem.Image = My.Resources.Resources.Folder16x16
        Me.OpenApplicationToolStripMenuItem.Name = "OpenApplicationToolStripMenuItem"
        Me.OpenApplicationToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.OpenApplicationToolStripMenuItem.Text = "Open Application..."
        '
        'CloneApplicationToolStripMenuItem
        '
        Me.CloneApplicationToolStripMenuItem.Image = My.Resources.Resources.DocumentsExchange16x16
        Me.CloneApplicationToolStripMenuItem.Name = "CloneApplicationToolStripMenuItem"
        Me.CloneApplicationToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.CloneApplicationToolStripMenuItem.Text = "Clone Application..."
        Me.CloneApplicationToolStripMenuItem.Visible = False
        '
        'NewApplicationToolStripMenuItem
        '
        Me.NewApplicationToolStripMenuItem.Image = My.Resources.Resources.DocumentNew16x16
        Me.NewApplicationToolStripMenuItem.Name = "NewApplicationToolStripMenuItem"
        Me.NewApplicationToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.NewApplicationToolStripMenuItem.Text = "New Application..."
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(229, 6)
        '
        'ReloadCurrentApplicationToolStripMenuItem
        '
        Me.ReloadCurrentApplicationToolStripMenuItem.Name = "ReloadCurrentApplicationToolStripMenuItem"
        Me.ReloadCurrentApplicationToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.ReloadCurrentApplicationToolStripMenuItem.Text = "Reload Current Application"
        '
        'ToolStripSeparator19
        '
        Me.ToolStripSeparator19.Name = "ToolStripSeparator19"
        Me.ToolStripSeparator19.Size = New System.Drawing.Size(229, 6)
        '
        'SaveApplicationToolStripMenuItem
        '
        Me.SaveApplicationToolStripMenuItem.Image = My.Resources.Resources.Save16x16
        Me.SaveApplicationToolStripMenuItem.Name = "SaveApplicationToolStripMenuItem"
        Me.SaveApplicationToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.SaveApplicationToolStripMenuItem.Text = "Save Application"
        '
        'SaveApplicationAsToolStripMenuItem
        '
        Me.SaveApplicationAsToolStripMenuItem.Name = "SaveApplicationAsToolStripMenuItem"
        Me.SaveApplicationAsToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.SaveApplicationAsToolStripMenuItem.Text = "Save Application As..."
        '
        'SaveApplicationSchemaAsToolStripMenuItem
        '
        Me.SaveApplicationSchemaAsToolStripMenuItem.Name = "SaveApplicationSchemaAsToolStripMenuItem"
        Me.SaveApplicationSchemaAsToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.SaveApplicationSchemaAsToolStripMenuItem.Text = "Save Application Schema As..."
        Me.SaveApplicationSchemaAsToolStripMenuItem.Visible = False
        '
        'MoveApplicationToolStripMeuItem
        '
        Me.MoveApplicationToolStripMeuItem.Name = "MoveApplicationToolStripMeuItem"
        Me.MoveApplicationToolStripMeuItem.Size = New System.Drawing.Size(232, 22)
        Me.MoveApplicationToolStripMeuItem.Text = "Move Application..."
        AddHandler Me.MoveApplicationToolStripMeuItem.Click, AddressOf Me.MoveApplicationToolStripMeuItem_Click
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(229, 6)
        '
        'SaveAllApplicationsToolStripMenuItem
        '
        Me.SaveAllApplicationsToolStripMenuItem.Image = My.Resources.Resources.SaveAs16x16
        Me.SaveAllApplicationsToolStripMenuItem.Name = "SaveAllApplicationsToolStripMenuItem"
        Me.SaveAllApplicationsToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.SaveAllApplicationsToolStripMenuItem.Text = "Save All Applications"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(229, 6)
        '
        'FilePackApplicationToolStripMenuItem
        '
        Me.FilePackApplicationToolStripMenuItem.Image = My.Resources.Resources.PackageNew32x32
        Me.FilePackApplicationToolStripMenuItem.Name = "FilePackApplicationToolStripMenuItem"
        Me.FilePackApplicationToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.FilePackApplicationToolStripMenuItem.Text = "File Pack Application..."
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(229, 6)
        '
        'CloseApplicationToolStripMenuItem
        '
        Me.CloseApplicationToolStripMenuItem.Name = "CloseApplicationToolStripMenuItem"
        Me.CloseApplicationToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.CloseApplicationToolStripMenuItem.Text = "Close Application"
        '
        'CloseAllApplicationsToolStripMenuItem
        '
        Me.CloseAllApplicationsToolStripMenuItem.Name = "CloseAllApplicationsToolStripMenuItem"
        Me.CloseAllApplicationsToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.CloseAllApplicationsToolStripMenuItem.Text = "Close All Applications"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(229, 6)
        '
        'OpenInQWWorkstationToolStripMenuItem
        '
        Me.OpenInQWWorkstationToolStripMenuItem.Name = "OpenInQWWorkstationToolStripMenuItem"
        Me.OpenInQWWorkstationToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.OpenInQWWorkstationToolStripMenuItem.Text = "Open in QW Workstation"
        '
        'DeleteApplicationToolStripMenuItem
        '
        Me.DeleteApplicationToolStripMenuItem.Image = My.Resources.Resources.Delete16x16
        Me.DeleteApplicationToolStripMenuItem.Name = "DeleteApplicationToolStripMenuItem"
        Me.DeleteApplicationToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.DeleteApplicationToolStripMenuItem.Text = "Delete Application"
        '
        'ClearApplicationDataToolStripMenuItem
        '
        Me.ClearApplicationDataToolStripMenuItem.Name = "ClearApplicationDataToolStripMenuItem"
        Me.ClearApplicationDataToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.ClearApplicationDataToolStripMenuItem.Text = "Clear Application Data"
        '
        'RenameApplicationToolStripMenuItem
        '
        Me.RenameApplicationToolStripMenuItem.Name = "RenameApplicationToolStripMenuItem"
        Me.RenameApplicationToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.RenameApplicationToolStripMenuItem.Text = "Rename Application"
        '
        'CleanApplicationToolStripMenuItem
        '
        Me.CleanApplicationToolStripMenuItem.Name = "CleanApplicationToolStripMenuItem"
        Me.CleanApplicationToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.CleanApplicationToolStripMenuItem.Text = "Refresh Application"
        '
        'ToolStripSeparator18
        '
        Me.ToolStripSeparator18.Name = "ToolStripSeparator18"
        Me.ToolStripSeparator18.Size = New System.Drawing.Size(229, 6)
        '
        'RecentApplicationsToolStripMenuItem
        '
        Me.RecentApplicationsToolStripMenuItem.Name = "RecentApplicationsToolStripMenuItem"
        Me.RecentApplicationsToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.RecentApplicationsToolStripMenuItem.Text = "Recent Applications"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(229, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'ViewToolStripMenuItem
        '
        Me.ViewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ApplicationPropertiesToolStripMenuItem, Me.UndoListToolStripMenuItem})
        Me.ViewToolStripMenuItem.Name = "ViewToolStripMenuItem"
        Me.ViewToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.ViewToolStripMenuItem.Text = "&View"
        Me.ViewToolStripMenuItem.Visible = False
        '
        'ApplicationPropertiesToolStripMenuItem
        '
        Me.ApplicationPropertiesToolStripMenuItem.Name = "ApplicationPropertiesToolStripMenuItem"
        Me.ApplicationPropertiesToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.ApplicationPropertiesToolStripMenuItem.Text = "Application Properties..."
        '
        'UndoListToolStripMenuItem
        '
        Me.UndoListToolStripMenuItem.Name = "UndoListToolStripMenuItem"
        Me.UndoListToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.UndoListToolStripMenuItem.Text = "Undo List"
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BackupApplicationToolStripMenuItem, Me.RestoreApplicationToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(47, 20)
        Me.ToolsToolStripMenuItem.Text = "&Tools"
        Me.ToolsToolStripMenuItem.Visible = False
        '
        'BackupApplicationToolStripMenuItem
        '
        Me.BackupApplicationToolStripMenuItem.Name = "BackupApplicationToolStripMenuItem"
        Me.BackupApplicationToolStripMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.BackupApplicationToolStripMenuItem.Text = "Archive Application..."
        '
        'RestoreApplicationToolStripMenuItem
        '
        Me.RestoreApplicationToolStripMenuItem.Name = "RestoreApplicationToolStripMenuItem"
        Me.RestoreApplicationToolStripMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.RestoreApplicationToolStripMenuItem.Text = "Restore Application..."
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContentsToolStripMenuItem, Me.ToolStripSeparator7, Me.LorvilorSelfHelpToolStripMenuItem, Me.EmailSupportToolStripMenuItem, Me.ToolStripSeparator1, Me.EnterReviewLicenseInformationToolStripMenuItem, Me.ToolStripSeparator9, Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'ContentsToolStripMenuItem
        '
        Me.ContentsToolStripMenuItem.Name = "ContentsToolStripMenuItem"
        Me.ContentsToolStripMenuItem.Size = New System.Drawing.Size(257, 22)
        Me.ContentsToolStripMenuItem.Text = "Online Video Tutorials"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(254, 6)
        '
        'LorvilorSelfHelpToolStripMenuItem
        '
        Me.LorvilorSelfHelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FAQsToolStripMenuItem, Me.ArticlesAndDocumentsToolStripMenuItem})
        Me.LorvilorSelfHelpToolStripMenuItem.Name = "LorvilorSelfHelpToolStripMenuItem"
        Me.LorvilorSelfHelpToolStripMenuItem.Size = New System.Drawing.Size(257, 22)
        Me.LorvilorSelfHelpToolStripMenuItem.Text = "Online Knowledge Base"
        '
        'FAQsToolStripMenuItem
        '
        Me.FAQsToolStripMenuItem.Name = "FAQsToolStripMenuItem"
        Me.FAQsToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.FAQsToolStripMenuItem.Text = "FAQs"
        '
        'ArticlesAndDocumentsToolStripMenuItem
        '
        Me.ArticlesAndDocumentsToolStripMenuItem.Name = "ArticlesAndDocumentsToolStripMenuItem"
        Me.ArticlesAndDocumentsToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.ArticlesAndDocumentsToolStripMenuItem.Text = "Articles and Documents"
        '
        'EmailSupportToolStripMenuItem
        '
        Me.EmailSupportToolStripMenuItem.Name = "EmailSupportToolStripMenuItem"
        Me.EmailSupportToolStripMenuItem.Size = New System.Drawing.Size(257, 22)
        Me.EmailSupportToolStripMenuItem.Text = "Technical Support"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(254, 6)
        '
        'EnterReviewLicenseInformationToolStripMenuItem
        '
        Me.EnterReviewLicenseInformationToolStripMenuItem.Name = "EnterReviewLicenseInformationToolStripMenuItem"
        Me.EnterReviewLicenseInformationToolStripMenuItem.Size = New System.Drawing.Size(257, 22)
        Me.EnterReviewLicenseInformationToolStripMenuItem.Text = "Enter / Review License Information"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(254, 6)
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(257, 22)
        Me.AboutToolStripMenuItem.Text = "&About"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ViewToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.WindowToolStripMenuItem, Me.HelpToolStripMenuItem, Me.CurrentUserToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(4, 2, 0, 2)
        Me.MenuStrip1.Size = New System.Drawing.Size(1008, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'WindowToolStripMenuItem
        '
        Me.WindowToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ViewApplicationsToolStripMenuItem, Me.SettingsToolStripMenuItem})
        Me.WindowToolStripMenuItem.Name = "WindowToolStripMenuItem"
        Me.WindowToolStripMenuItem.Size = New System.Drawing.Size(63, 20)
        Me.WindowToolStripMenuItem.Text = "Tools"
        '
        'ViewApplicationsToolStripMenuItem
        '
        Me.ViewApplicationsToolStripMenuItem.Name = "ViewApplicationsToolStripMenuItem"
        Me.ViewApplicationsToolStripMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.ViewApplicationsToolStripMenuItem.Text = "View Active or Open Applications..."
        '
        'CurrentUserToolStripMenuItem
        '
        Me.CurrentUserToolStripMenuItem.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.CurrentUserToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoginToolStripMenuItem, Me.LogOutToolStripMenuItem, Me.ToolStripMenuItem1, Me.ViewProfileToolStripMenuItem, Me.ToolStripSeparator8, Me.ChangePasswordToolStripMenuItem})
        Me.CurrentUserToolStripMenuItem.Name = "CurrentUserToolStripMenuItem"
        Me.CurrentUserToolStripMenuItem.Size = New System.Drawing.Size(85, 20)
        Me.CurrentUserToolStripMenuItem.Text = "Current User"
        '
        'LoginToolStripMenuItem
        '
        Me.LoginToolStripMenuItem.Name = "LoginToolStripMenuItem"
        Me.LoginToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.LoginToolStripMenuItem.Text = "Sign In / Switch User"
        '
        'LogOutToolStripMenuItem
        '
        Me.LogOutToolStripMenuItem.Name = "LogOutToolStripMenuItem"
        Me.LogOutToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.LogOutToolStripMenuItem.Text = "Sign Out"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(179, 6)
        '
        'ViewProfileToolStripMenuItem
        '
        Me.ViewProfileToolStripMenuItem.Name = "ViewProfileToolStripMenuItem"
        Me.ViewProfileToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.ViewProfileToolStripMenuItem.Text = "View Profile"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(179, 6)
        '
        'ChangePasswordToolStripMenuItem
        '
        Me.ChangePasswordToolStripMenuItem.Name = "ChangePasswordToolStripMenuItem"
        Me.ChangePasswordToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.ChangePasswordToolStripMenuItem.Text = "Change Password"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripButton, Me.CloneApplicationToolStripButton, Me.SaveToolStripButton, Me.NewToolStripButton, Me.ToolStripSeparator15, Me.SaveAllToolStripButton, Me.ToolStripSeparator3, Me.FolderScriptToolStripButton, Me.ToolStripSeparator17, Me.HelpToolStripButton, Me.OnlineHelpToolStripButton})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(1008, 25)
        Me.ToolStrip1.TabIndex = 3
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'OpenToolStripButton
        '
        Me.OpenToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.OpenToolStripButton.Image = My.Resources.Resources.Folder16x16
        Me.OpenToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.OpenToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OpenToolStripButton.Name = "OpenToolStripButton"
        Me.OpenToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.OpenToolStripButton.Text = "Open Application"
        '
        'CloneApplicationToolStripButton
        '
        Me.CloneApplicationToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CloneApplicationToolStripButton.Image = My.Resources.Resources.DocumentsExchange16x16
        Me.CloneApplicationToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.CloneApplicationToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CloneApplicationToolStripButton.Name = "CloneApplicationToolStripButton"
        Me.CloneApplicationToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.CloneApplicationToolStripButton.Text = "Clone Application"
        Me.CloneApplicationToolStripButton.Visible = False
        '
        'SaveToolStripButton
        '
        Me.SaveToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveToolStripButton.Image = My.Resources.Resources.Save16x16
        Me.SaveToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.SaveToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveToolStripButton.Name = "SaveToolStripButton"
        Me.SaveToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.SaveToolStripButton.Text = "Save"
        '
        'NewToolStripButton
        '
        Me.NewToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.NewToolStripButton.Image = My.Resources.Resources.DocumentNew16x16
        Me.NewToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.NewToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.NewToolStripButton.Name = "NewToolStripButton"
        Me.NewToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.NewToolStripButton.Text = "New Application"
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New System.Drawing.Size(6, 25)
        '
        'SaveAllToolStripButton
        '
        Me.SaveAllToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveAllToolStripButton.Image = My.Resources.Resources.SaveAs16x16
        Me.SaveAllToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.SaveAllToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveAllToolStripButton.Name = "SaveAllToolStripButton"
        Me.SaveAllToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.SaveAllToolStripButton.Text = "Save All"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'FolderScriptToolStripButton
        '
        Me.FolderScriptToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FolderScriptToolStripButton.Image = My.Resources.Resources.FolderScript16x16
        Me.FolderScriptToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.FolderScriptToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FolderScriptToolStripButton.Name = "FolderScriptToolStripButton"
        Me.FolderScriptToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.FolderScriptToolStripButton.Text = "Edit Folder Script"
        Me.FolderScriptToolStripButton.Visible = False
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        Me.ToolStripSeparator17.Size = New System.Drawing.Size(6, 25)
        Me.ToolStripSeparator17.Visible = False
        '
        'HelpToolStripButton
        '
        Me.HelpToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.HelpToolStripButton.Image = My.Resources.Resources.Help16x16
        Me.HelpToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.HelpToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.HelpToolStripButton.Name = "HelpToolStripButton"
        Me.HelpToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.HelpToolStripButton.Text = "Help"
        Me.HelpToolStripButton.Visible = False
        '
        'OnlineHelpToolStripButton
        '
        Me.OnlineHelpToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.OnlineHelpToolStripButton.Image = My.Resources.Resources.HelpEarth16x16
        Me.OnlineHelpToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.OnlineHelpToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OnlineHelpToolStripButton.Name = "OnlineHelpToolStripButton"
        Me.OnlineHelpToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.OnlineHelpToolStripButton.Text = "Online Help"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 49)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.TabControlEx1)
        Me.SplitContainer1.Panel2Collapsed = True
        Me.SplitContainer1.Size = New System.Drawing.Size(1008, 645)
        Me.SplitContainer1.SplitterDistance = 701
        Me.SplitContainer1.TabIndex = 5
        '
        'TabControlEx1
        '
        Me.TabControlEx1.Controls.Add(Me.BeginTabPage)
        Me.TabControlEx1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlEx1.EnableCloseButton = True
        Me.TabControlEx1.EnableTabReorder = False
        Me.TabControlEx1.Location = New System.Drawing.Point(0, 0)
        Me.TabControlEx1.Margin = New System.Windows.Forms.Padding(0)
        Me.TabControlEx1.Name = "TabControlEx1"
        Me.TabControlEx1.Padding = New System.Drawing.Point(0, 0)
        Me.TabControlEx1.SelectedIndex = 0
        Me.TabControlEx1.Size = New System.Drawing.Size(1008, 645)
        GradientRenderStyle1.GradientBegin = System.Drawing.Color.AliceBlue
        GradientRenderStyle1.GradientEnd = System.Drawing.Color.Gainsboro
        Me.TabControlEx1.TabHoverStyle = GradientRenderStyle1
        Me.TabControlEx1.TabIndex = 4
        GradientRenderStyle2.GradientBegin = System.Drawing.Color.Beige
        GradientRenderStyle2.GradientEnd = System.Drawing.Color.Gold
        Me.TabControlEx1.TabSelectedStyle = GradientRenderStyle2
        GradientRenderStyle3.GradientBegin = System.Drawing.SystemColors.ControlLight
        GradientRenderStyle3.GradientEnd = System.Drawing.SystemColors.ControlLightLight
        Me.TabControlEx1.TabStyle = GradientRenderStyle3
        '
        'BeginTabPage
        '
        Me.BeginTabPage.BackColor = System.Drawing.SystemColors.Control
        Me.BeginTabPage.Location = New System.Drawing.Point(4, 25)
        Me.BeginTabPage.Margin = New System.Windows.Forms.Padding(0)
        Me.BeginTabPage.Name = "BeginTabPage"
        Me.BeginTabPage.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.BeginTabPage.Size = New System.Drawing.Size(1000, 616)
        Me.BeginTabPage.TabIndex = 0
        Me.BeginTabPage.Text = "Main Menu"
        '
        'SettingsToolStripMenuItem
        '
        Me.SettingsToolStripMenuItem.Name = "SettingsToolStripMenuItem"
        Me.SettingsToolStripMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.SettingsToolStripMenuItem.Text = "Settings..."
        AddHandler Me.SettingsToolStripMenuItem.Click, AddressOf Me.SettingsToolStripMenuItem_Click
        '
        'MainForm2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(1008, 716)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "MainForm2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.TabControlEx1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents CurrentAppToolStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents EditorsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveBackgroundWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewApplicationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OpenApplicationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ViewToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ContentsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As ToolStripSeparator
    Friend WithEvents LorvilorSelfHelpToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EmailSupportToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents NewToolStripButton As ToolStripButton
    Friend WithEvents OpenToolStripButton As ToolStripButton
    Friend WithEvents SaveToolStripButton As ToolStripButton
    Friend WithEvents SaveAllToolStripButton As ToolStripButton
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents HelpToolStripButton As ToolStripButton
    Friend WithEvents TabControlEx1 As TabControlEx
    Friend WithEvents OnlineHelpToolStripButton As ToolStripButton
    Friend WithEvents SaveApplicationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SaveApplicationAsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SaveAllApplicationsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents CloseApplicationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CloseAllApplicationsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As ToolStripSeparator
    Friend WithEvents RecentApplicationsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As ToolStripSeparator
    Friend WithEvents WindowToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents BeginTabPage As TabPage
    Friend WithEvents BeginView1 As BeginView
    Friend WithEvents ToolStripSeparator11 As ToolStripSeparator
    Friend WithEvents FilePackApplicationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator12 As ToolStripSeparator
    Friend WithEvents ViewApplicationsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CloneApplicationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ApplicationPropertiesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CloneApplicationToolStripButton As ToolStripButton
    Friend WithEvents ToolStripSeparator15 As ToolStripSeparator
    Friend WithEvents FolderScriptToolStripButton As ToolStripButton
    Friend WithEvents ToolStripSeparator17 As ToolStripSeparator
    Friend WithEvents SaveApplicationSchemaAsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteApplicationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator18 As ToolStripSeparator
    Friend WithEvents RenameApplicationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ReloadCurrentApplicationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator19 As ToolStripSeparator
    Friend WithEvents BackupApplicationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RestoreApplicationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ClearApplicationDataToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents UndoListToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CurrentUserToolStripStatusLabel As ToolStripStatusLabel
    Friend WithEvents CurrentUserToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LoginToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LogOutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ViewProfileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
    Friend WithEvents ChangePasswordToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EnterReviewLicenseInformationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As ToolStripSeparator
    Friend WithEvents CleanApplicationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents FAQsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ArticlesAndDocumentsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OpenInQWWorkstationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MoveApplicationToolStripMeuItem As ToolStripMenuItem
    Friend WithEvents SettingsToolStripMenuItem As ToolStripMenuItem
End Class
