<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SecurityEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.UsersBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.AddUserToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.RemoveUserToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CopyUserToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.SetPasswordToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.RemovePasswordToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ManageGroupsToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.HelpToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.AuditLogsToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.UserFullNameTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.UserNameTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.SearchTextBox1 = New QW6Admin.SearchTextBox()
        Me.UserPropertyGrid = New QW6Admin.PropertyGridEx()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        CType(Me.UsersBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'UsersBindingSource
        '
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddUserToolStripButton, Me.RemoveUserToolStripButton, Me.ToolStripSeparator1, Me.CopyUserToolStripButton, Me.ToolStripSeparator2, Me.SetPasswordToolStripButton, Me.RemovePasswordToolStripButton, Me.ToolStripSeparator3, Me.ManageGroupsToolStripButton, Me.ToolStripSeparator4, Me.AuditLogsToolStripButton, Me.ToolStripSeparator5, Me.HelpToolStripButton})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(876, 25)
        Me.ToolStrip1.TabIndex = 2
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'AddUserToolStripButton
        '
        Me.AddUserToolStripButton.Image = My.Resources.Resources.user_add
        Me.AddUserToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AddUserToolStripButton.Name = "AddUserToolStripButton"
        Me.AddUserToolStripButton.Size = New System.Drawing.Size(75, 22)
        Me.AddUserToolStripButton.Text = "Add User"
        '
        'RemoveUserToolStripButton
        '
        Me.RemoveUserToolStripButton.Image = My.Resources.Resources.user_delete
        Me.RemoveUserToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RemoveUserToolStripButton.Name = "RemoveUserToolStripButton"
        Me.RemoveUserToolStripButton.Size = New System.Drawing.Size(96, 22)
        Me.RemoveUserToolStripButton.Text = "Remove User"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'CopyUserToolStripButton
        '
        Me.CopyUserToolStripButton.Image = My.Resources.Resources.user_copy
        Me.CopyUserToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CopyUserToolStripButton.Name = "CopyUserToolStripButton"
        Me.CopyUserToolStripButton.Size = New System.Drawing.Size(81, 22)
        Me.CopyUserToolStripButton.Text = "Copy User"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'SetPasswordToolStripButton
        '
        Me.SetPasswordToolStripButton.Image = My.Resources.Resources.key_add
        Me.SetPasswordToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SetPasswordToolStripButton.Name = "SetPasswordToolStripButton"
        Me.SetPasswordToolStripButton.Size = New System.Drawing.Size(96, 22)
        Me.SetPasswordToolStripButton.Text = "Set Password"
        '
        'RemovePasswordToolStripButton
        '
        Me.RemovePasswordToolStripButton.Image = My.Resources.Resources.key_delete
        Me.RemovePasswordToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RemovePasswordToolStripButton.Name = "RemovePasswordToolStripButton"
        Me.RemovePasswordToolStripButton.Size = New System.Drawing.Size(123, 22)
        Me.RemovePasswordToolStripButton.Text = "Remove Password"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        Me.ToolStripSeparator3.Visible = False
        '
        'ManageGroupsToolStripButton
        '
        Me.ManageGroupsToolStripButton.Image = My.Resources.Resources.users_group
        Me.ManageGroupsToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ManageGroupsToolStripButton.Name = "ManageGroupsToolStripButton"
        Me.ManageGroupsToolStripButton.Size = New System.Drawing.Size(111, 22)
        Me.ManageGroupsToolStripButton.Text = "Manage Groups"
        Me.ManageGroupsToolStripButton.Visible = False
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'HelpToolStripButton
        '
        Me.HelpToolStripButton.Image = My.Resources.Resources.Help16x16
        Me.HelpToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.HelpToolStripButton.Name = "HelpToolStripButton"
        Me.HelpToolStripButton.Size = New System.Drawing.Size(52, 22)
        Me.HelpToolStripButton.Text = "Help"
        '
        'AuditLogsToolStripButton
        '
        Me.AuditLogsToolStripButton.Image = My.Resources.Resources.AuditLogs32x32
        Me.AuditLogsToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AuditLogsToolStripButton.Name = "AuditLogsToolStripButton"
        Me.AuditLogsToolStripButton.Size = New System.Drawing.Size(52, 22)
        Me.AuditLogsToolStripButton.Text = "Logs"
        AddHandler Me.AuditLogsToolStripButton.Click, AddressOf Me.AuditLogsToolStripButton_Click
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.Location = New System.Drawing.Point(4, 34)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(4)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.DataGridView1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Panel1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.UserPropertyGrid)
        Me.SplitContainer1.Size = New System.Drawing.Size(868, 505)
        Me.SplitContainer1.SplitterDistance = 470
        Me.SplitContainer1.SplitterWidth = 5
        Me.SplitContainer1.TabIndex = 3
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeColumns = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.AutoGenerateColumns = False
        Me.DataGridView1.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DataGridView1.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.UserFullNameTextBoxColumn, Me.UserNameTextBoxColumn})
        Me.DataGridView1.DataSource = Me.UsersBindingSource
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.EnableHeadersVisualStyles = False
        Me.DataGridView1.Location = New System.Drawing.Point(0, 41)
        Me.DataGridView1.Margin = New System.Windows.Forms.Padding(4)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.RowHeadersWidth = 10
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Size = New System.Drawing.Size(470, 464)
        Me.DataGridView1.TabIndex = 3
        AddHandler Me.DataGridView1.DataBindingComplete, AddressOf Me.DataGridView1_DataBindingComplete
        '
        'UserFullNameTextBoxColumn
        '
        Me.UserFullNameTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.UserFullNameTextBoxColumn.DataPropertyName = "FullName"
        Me.UserFullNameTextBoxColumn.FillWeight = 50.0!
        Me.UserFullNameTextBoxColumn.Frozen = True
        Me.UserFullNameTextBoxColumn.HeaderText = "Full Name"
        Me.UserFullNameTextBoxColumn.Name = "UserFullNameTextBoxColumn"
        Me.UserFullNameTextBoxColumn.ReadOnly = True
        Me.UserFullNameTextBoxColumn.Width = 179
        '
        'UserNameTextBoxColumn
        '
        Me.UserNameTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.UserNameTextBoxColumn.DataPropertyName = "UserName"
        Me.UserNameTextBoxColumn.FillWeight = 50.0!
        Me.UserNameTextBoxColumn.HeaderText = "User Name"
        Me.UserNameTextBoxColumn.Name = "UserNameTextBoxColumn"
        Me.UserNameTextBoxColumn.ReadOnly = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Panel1.Controls.Add(Me.SearchTextBox1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(470, 41)
        Me.Panel1.TabIndex = 2
        '
        'SearchTextBox1
        '
        Me.SearchTextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SearchTextBox1.Location = New System.Drawing.Point(4, 9)
        Me.SearchTextBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.SearchTextBox1.Name = "SearchTextBox1"
        Me.SearchTextBox1.PlaceholderText = "Search users"
        Me.SearchTextBox1.Size = New System.Drawing.Size(460, 20)
        Me.SearchTextBox1.TabIndex = 0
        '
        'UserPropertyGrid
        '
        Me.UserPropertyGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UserPropertyGrid.HelpVisible = False
        Me.UserPropertyGrid.Location = New System.Drawing.Point(0, 0)
        Me.UserPropertyGrid.Margin = New System.Windows.Forms.Padding(4)
        Me.UserPropertyGrid.Name = "UserPropertyGrid"
        Me.UserPropertyGrid.PropertySort = System.Windows.Forms.PropertySort.Categorized
        Me.UserPropertyGrid.Size = New System.Drawing.Size(393, 505)
        Me.UserPropertyGrid.TabIndex = 0
        Me.UserPropertyGrid.ToolbarVisible = False
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewTextBoxColumn1.DataPropertyName = "FullName"
        Me.DataGridViewTextBoxColumn1.FillWeight = 50.0!
        Me.DataGridViewTextBoxColumn1.Frozen = True
        Me.DataGridViewTextBoxColumn1.HeaderText = "Full Name"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Width = 179
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn2.DataPropertyName = "UserName"
        Me.DataGridViewTextBoxColumn2.FillWeight = 50.0!
        Me.DataGridViewTextBoxColumn2.HeaderText = "User Name"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'SecurityEditor
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "SecurityEditor"
        Me.Size = New System.Drawing.Size(876, 543)
        CType(Me.UsersBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents UsersBindingSource As BindingSource
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents UserPropertyGrid As PropertyGridEx
    Friend WithEvents AddUserToolStripButton As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents RemoveUserToolStripButton As ToolStripButton
    Friend WithEvents CopyUserToolStripButton As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents SetPasswordToolStripButton As ToolStripButton
    Friend WithEvents RemovePasswordToolStripButton As ToolStripButton
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents HelpToolStripButton As ToolStripButton
    Friend WithEvents DataGridView1 As DataGridView
    Friend WithEvents Panel1 As Panel
    Friend WithEvents DataGridViewTextBoxColumn1 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As DataGridViewTextBoxColumn
    Friend WithEvents SearchTextBox1 As SearchTextBox
    Friend WithEvents ManageGroupsToolStripButton As ToolStripButton
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents UserFullNameTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents UserNameTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents AuditLogsToolStripButton As ToolStripButton
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
End Class
