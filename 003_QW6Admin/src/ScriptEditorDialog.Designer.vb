<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScriptEditorDialog
    Inherits Syncfusion.WinForms.Controls.SfForm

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
        Dim ScriptViewModel2 As QW6Admin.ScriptViewModel = New QW6Admin.ScriptViewModel()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ScriptEditorDialog))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewFolderScriptMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewAppScriptMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewScriptToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeperatorSectionNew = New System.Windows.Forms.ToolStripSeparator()
        Me.OpenGlobalScriptToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFolderScriptToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenAppScriptMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenSumStatScriptMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenScriptToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeperatorSectionOpen = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveScriptToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeperatorSectionSave = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ScriptEditor1 = New QW6Admin.ScriptEditor()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(4, 2, 0, 2)
        Me.MenuStrip1.Size = New System.Drawing.Size(784, 24)
        Me.MenuStrip1.TabIndex = 3
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewFolderScriptMenuItem, Me.NewAppScriptMenuItem, Me.NewScriptToolStripMenuItem, Me.ToolStripSeperatorSectionNew, Me.OpenGlobalScriptToolStripMenuItem, Me.OpenFolderScriptToolStripMenuItem, Me.OpenAppScriptMenuItem, Me.OpenSumStatScriptMenuItem, Me.OpenScriptToolStripMenuItem, Me.ToolStripSeperatorSectionOpen, Me.SaveScriptToolStripMenuItem, Me.ToolStripSeperatorSectionSave, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'NewFolderScriptMenuItem
        '
        Me.NewFolderScriptMenuItem.Name = "NewFolderScriptMenuItem"
        Me.NewFolderScriptMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.NewFolderScriptMenuItem.Text = "New Folder Script..."
        '
        'NewAppScriptMenuItem
        '
        Me.NewAppScriptMenuItem.Name = "NewAppScriptMenuItem"
        Me.NewAppScriptMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.NewAppScriptMenuItem.Text = "New Application Script..."
        AddHandler Me.NewAppScriptMenuItem.Click, AddressOf Me.NewAppScriptMenuItem_Click
        '
        'NewScriptToolStripMenuItem
        '
        Me.NewScriptToolStripMenuItem.Name = "NewScriptToolStripMenuItem"
        Me.NewScriptToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.NewScriptToolStripMenuItem.Text = "New External Script"
        '
        'ToolStripSeperatorSectionNew
        '
        Me.ToolStripSeperatorSectionNew.Name = "ToolStripSeperatorSectionNew"
        Me.ToolStripSeperatorSectionNew.Size = New System.Drawing.Size(206, 6)
        '
        'OpenGlobalScriptToolStripMenuItem
        '
        Me.OpenGlobalScriptToolStripMenuItem.Name = "OpenGlobalScriptToolStripMenuItem"
        Me.OpenGlobalScriptToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.OpenGlobalScriptToolStripMenuItem.Text = "Open Global Script"
        '
        'OpenFolderScriptToolStripMenuItem
        '
        Me.OpenFolderScriptToolStripMenuItem.Name = "OpenFolderScriptToolStripMenuItem"
        Me.OpenFolderScriptToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.OpenFolderScriptToolStripMenuItem.Text = "Open Folder Script..."
        '
        'OpenAppScriptMenuItem
        '
        Me.OpenAppScriptMenuItem.Name = "OpenAppScriptMenuItem"
        Me.OpenAppScriptMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.OpenAppScriptMenuItem.Text = "Open Application Script..."
        AddHandler Me.OpenAppScriptMenuItem.Click, AddressOf Me.OpenAppScriptMenuItem_Click
        '
        'OpenSumStatScriptMenuItem
        '
        Me.OpenSumStatScriptMenuItem.Name = "OpenSumStatScriptMenuItem"
        Me.OpenSumStatScriptMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.OpenSumStatScriptMenuItem.Text = "Open Sum Stat Script"
        AddHandler Me.OpenSumStatScriptMenuItem.Click, AddressOf Me.OpenSumStatScriptMenuItem_Click
        '
        'OpenScriptToolStripMenuItem
        '
        Me.OpenScriptToolStripMenuItem.Name = "OpenScriptToolStripMenuItem"
        Me.OpenScriptToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.OpenScriptToolStripMenuItem.Text = "Open External Script..."
        '
        'ToolStripSeperatorSectionOpen
        '
        Me.ToolStripSeperatorSectionOpen.Name = "ToolStripSeperatorSectionOpen"
        Me.ToolStripSeperatorSectionOpen.Size = New System.Drawing.Size(206, 6)
        '
        'SaveScriptToolStripMenuItem
        '
        Me.SaveScriptToolStripMenuItem.Name = "SaveScriptToolStripMenuItem"
        Me.SaveScriptToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.SaveScriptToolStripMenuItem.Text = "Save Script"
        '
        'ToolStripSeperatorSectionSave
        '
        Me.ToolStripSeperatorSectionSave.Name = "ToolStripSeperatorSectionSave"
        Me.ToolStripSeperatorSectionSave.Size = New System.Drawing.Size(206, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(280, 43)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(214, 24)
        Me.Label1.TabIndex = 37
        Me.Label1.Text = "QW6Admin Script Editor"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox1.Image = Global.QW6Admin.My.Resources.Resources.qw6banner
        Me.PictureBox1.Location = New System.Drawing.Point(0, 24)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(784, 64)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 36
        Me.PictureBox1.TabStop = False
        '
        'ScriptEditor1
        '
        Me.ScriptEditor1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScriptEditor1.EditCurrentApplicationScriptOnly = False
        Me.ScriptEditor1.Location = New System.Drawing.Point(0, 88)
        Me.ScriptEditor1.Margin = New System.Windows.Forms.Padding(4)
        Me.ScriptEditor1.Name = "ScriptEditor1"
        ScriptViewModel2.FileName = ""
        ScriptViewModel2.IsDeleted = False
        ScriptViewModel2.Script = ""
        ScriptViewModel2.ScriptReferencesUpdated = False
        Me.ScriptEditor1.ScriptModel = ScriptViewModel2
        Me.ScriptEditor1.Size = New System.Drawing.Size(784, 473)
        Me.ScriptEditor1.TabIndex = 38
        '
        'ScriptEditorDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 561)
        Me.Controls.Add(Me.ScriptEditor1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimizeBox = False
        Me.Name = "ScriptEditorDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "(Untitled Script)"
        AddHandler Me.FormClosed, AddressOf Me.ScriptEditorDialog_FormClosed
        AddHandler Me.Load, AddressOf Me.ScriptEditorDialog_Load
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents FileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NewScriptToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeperatorSectionNew As ToolStripSeparator
    Friend WithEvents OpenGlobalScriptToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OpenFolderScriptToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OpenScriptToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeperatorSectionOpen As ToolStripSeparator
    Friend WithEvents SaveScriptToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeperatorSectionSave As ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Label1 As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents ScriptEditor1 As ScriptEditor
    Friend WithEvents NewFolderScriptMenuItem As ToolStripMenuItem
    Friend WithEvents NewAppScriptMenuItem As ToolStripMenuItem
    Friend WithEvents OpenAppScriptMenuItem As ToolStripMenuItem
    Friend WithEvents OpenSumStatScriptMenuItem As ToolStripMenuItem
End Class
