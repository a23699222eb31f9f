<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ApplicationPropertiesDialog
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ApplicationPropertiesDialog))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.FileSystemTabPage = New System.Windows.Forms.TabPage()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.ExistsColumn = New System.Windows.Forms.DataGridViewImageColumn()
        Me.NameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ModifiedColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SizeColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AttributesColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FileSystemBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.SecurityTabPage = New System.Windows.Forms.TabPage()
        Me.SecurityTextBox = New System.Windows.Forms.TextBox()
        Me.PathLabel = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.FileSystemTabPage.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileSystemBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SecurityTabPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(450, 400)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(162, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(84, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.FileSystemTabPage)
        Me.TabControl1.Controls.Add(Me.SecurityTabPage)
        Me.TabControl1.Location = New System.Drawing.Point(12, 52)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(600, 342)
        Me.TabControl1.TabIndex = 1
        '
        'FileSystemTabPage
        '
        Me.FileSystemTabPage.Controls.Add(Me.DataGridView1)
        Me.FileSystemTabPage.Location = New System.Drawing.Point(4, 22)
        Me.FileSystemTabPage.Name = "FileSystemTabPage"
        Me.FileSystemTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.FileSystemTabPage.Size = New System.Drawing.Size(592, 316)
        Me.FileSystemTabPage.TabIndex = 1
        Me.FileSystemTabPage.Text = "File System"
        Me.FileSystemTabPage.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AutoGenerateColumns = False
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ExistsColumn, Me.NameColumn, Me.ModifiedColumn, Me.SizeColumn, Me.AttributesColumn})
        Me.DataGridView1.DataSource = Me.FileSystemBindingSource
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.Location = New System.Drawing.Point(3, 3)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.Size = New System.Drawing.Size(586, 310)
        Me.DataGridView1.TabIndex = 0
        '
        'ExistsColumn
        '
        Me.ExistsColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ExistsColumn.DataPropertyName = "ExistsImage"
        Me.ExistsColumn.HeaderText = "Exists"
        Me.ExistsColumn.Name = "ExistsColumn"
        Me.ExistsColumn.ReadOnly = True
        Me.ExistsColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ExistsColumn.Width = 40
        '
        'NameColumn
        '
        Me.NameColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.NameColumn.DataPropertyName = "Name"
        Me.NameColumn.HeaderText = "Name"
        Me.NameColumn.Name = "NameColumn"
        Me.NameColumn.ReadOnly = True
        Me.NameColumn.Width = 60
        '
        'ModifiedColumn
        '
        Me.ModifiedColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ModifiedColumn.DataPropertyName = "Modified"
        Me.ModifiedColumn.HeaderText = "Modified"
        Me.ModifiedColumn.Name = "ModifiedColumn"
        Me.ModifiedColumn.ReadOnly = True
        Me.ModifiedColumn.Width = 72
        '
        'SizeColumn
        '
        Me.SizeColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.SizeColumn.DataPropertyName = "Size"
        Me.SizeColumn.HeaderText = "Size"
        Me.SizeColumn.Name = "SizeColumn"
        Me.SizeColumn.ReadOnly = True
        Me.SizeColumn.Width = 52
        '
        'AttributesColumn
        '
        Me.AttributesColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.AttributesColumn.DataPropertyName = "Attributes"
        Me.AttributesColumn.HeaderText = "Attributes"
        Me.AttributesColumn.Name = "AttributesColumn"
        Me.AttributesColumn.ReadOnly = True
        Me.AttributesColumn.Width = 76
        '
        'SecurityTabPage
        '
        Me.SecurityTabPage.Controls.Add(Me.SecurityTextBox)
        Me.SecurityTabPage.Location = New System.Drawing.Point(4, 22)
        Me.SecurityTabPage.Name = "SecurityTabPage"
        Me.SecurityTabPage.Size = New System.Drawing.Size(592, 316)
        Me.SecurityTabPage.TabIndex = 3
        Me.SecurityTabPage.Text = "Security"
        Me.SecurityTabPage.UseVisualStyleBackColor = True
        '
        'SecurityTextBox
        '
        Me.SecurityTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SecurityTextBox.Location = New System.Drawing.Point(0, 0)
        Me.SecurityTextBox.Multiline = True
        Me.SecurityTextBox.Name = "SecurityTextBox"
        Me.SecurityTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.SecurityTextBox.Size = New System.Drawing.Size(592, 316)
        Me.SecurityTextBox.TabIndex = 0
        '
        'PathLabel
        '
        Me.PathLabel.AutoSize = True
        Me.PathLabel.Location = New System.Drawing.Point(12, 18)
        Me.PathLabel.Name = "PathLabel"
        Me.PathLabel.Size = New System.Drawing.Size(29, 13)
        Me.PathLabel.TabIndex = 2
        Me.PathLabel.Text = "Path"
        '
        'ApplicationPropertiesDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(624, 441)
        Me.Controls.Add(Me.PathLabel)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ApplicationPropertiesDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Application Properties"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.FileSystemTabPage.ResumeLayout(False)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FileSystemBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SecurityTabPage.ResumeLayout(False)
        Me.SecurityTabPage.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents FileSystemTabPage As System.Windows.Forms.TabPage
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents FileSystemBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents SecurityTabPage As System.Windows.Forms.TabPage
    Friend WithEvents SecurityTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PathLabel As System.Windows.Forms.Label
    Friend WithEvents ExistsColumn As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents NameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ModifiedColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SizeColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AttributesColumn As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
