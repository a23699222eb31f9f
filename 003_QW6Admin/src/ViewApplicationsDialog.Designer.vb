<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ViewApplicationsDialog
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
        Me.ActivateButton = New System.Windows.Forms.Button()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.CloseItemsButton = New System.Windows.Forms.Button()
        Me.SelectAllButton = New System.Windows.Forms.Button()
        Me.ApplicationsDataGridView = New System.Windows.Forms.DataGridView()
        Me.TitleTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NameTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FilePathTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ApplicationsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.ApplicationsDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ApplicationsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ActivateButton
        '
        Me.ActivateButton.Location = New System.Drawing.Point(499, 12)
        Me.ActivateButton.Name = "ActivateButton"
        Me.ActivateButton.Size = New System.Drawing.Size(96, 23)
        Me.ActivateButton.TabIndex = 1
        Me.ActivateButton.Text = "Activate"
        Me.ActivateButton.UseVisualStyleBackColor = True
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(499, 41)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(96, 23)
        Me.SaveButton.TabIndex = 2
        Me.SaveButton.Text = "Save"
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'CloseItemsButton
        '
        Me.CloseItemsButton.Location = New System.Drawing.Point(499, 110)
        Me.CloseItemsButton.Name = "CloseItemsButton"
        Me.CloseItemsButton.Size = New System.Drawing.Size(96, 23)
        Me.CloseItemsButton.TabIndex = 4
        Me.CloseItemsButton.Text = "Close Item(s)"
        Me.CloseItemsButton.UseVisualStyleBackColor = True
        '
        'SelectAllButton
        '
        Me.SelectAllButton.Location = New System.Drawing.Point(499, 70)
        Me.SelectAllButton.Name = "SelectAllButton"
        Me.SelectAllButton.Size = New System.Drawing.Size(96, 23)
        Me.SelectAllButton.TabIndex = 3
        Me.SelectAllButton.Text = "Select All"
        Me.SelectAllButton.UseVisualStyleBackColor = True
        '
        'ApplicationsDataGridView
        '
        Me.ApplicationsDataGridView.AllowUserToAddRows = False
        Me.ApplicationsDataGridView.AllowUserToDeleteRows = False
        Me.ApplicationsDataGridView.AutoGenerateColumns = False
        Me.ApplicationsDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ApplicationsDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TitleTextBoxColumn, Me.NameTextBoxColumn, Me.FilePathTextBoxColumn})
        Me.ApplicationsDataGridView.DataSource = Me.ApplicationsBindingSource
        Me.ApplicationsDataGridView.Location = New System.Drawing.Point(12, 12)
        Me.ApplicationsDataGridView.Name = "ApplicationsDataGridView"
        Me.ApplicationsDataGridView.ReadOnly = True
        Me.ApplicationsDataGridView.RowHeadersVisible = False
        Me.ApplicationsDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ApplicationsDataGridView.Size = New System.Drawing.Size(481, 283)
        Me.ApplicationsDataGridView.TabIndex = 0
        '
        'TitleTextBoxColumn
        '
        Me.TitleTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.TitleTextBoxColumn.DataPropertyName = "Title"
        Me.TitleTextBoxColumn.HeaderText = "Title"
        Me.TitleTextBoxColumn.Name = "TitleTextBoxColumn"
        Me.TitleTextBoxColumn.ReadOnly = True
        Me.TitleTextBoxColumn.Width = 52
        '
        'NameTextBoxColumn
        '
        Me.NameTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.NameTextBoxColumn.DataPropertyName = "Name"
        Me.NameTextBoxColumn.HeaderText = "Name"
        Me.NameTextBoxColumn.Name = "NameTextBoxColumn"
        Me.NameTextBoxColumn.ReadOnly = True
        Me.NameTextBoxColumn.Width = 60
        '
        'FilePathTextBoxColumn
        '
        Me.FilePathTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.FilePathTextBoxColumn.DataPropertyName = "FilePath"
        Me.FilePathTextBoxColumn.HeaderText = "Path"
        Me.FilePathTextBoxColumn.Name = "FilePathTextBoxColumn"
        Me.FilePathTextBoxColumn.ReadOnly = True
        '
        'ApplicationsBindingSource
        '
        Me.ApplicationsBindingSource.AllowNew = False
        '
        'ViewApplicationsDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(607, 307)
        Me.Controls.Add(Me.ApplicationsDataGridView)
        Me.Controls.Add(Me.SelectAllButton)
        Me.Controls.Add(Me.CloseItemsButton)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.ActivateButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ViewApplicationsDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Applications"
        CType(Me.ApplicationsDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ApplicationsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ActivateButton As Button
    Friend WithEvents SaveButton As Button
    Friend WithEvents CloseItemsButton As Button
    Friend WithEvents SelectAllButton As Button
    Friend WithEvents ApplicationsDataGridView As DataGridView
    Friend WithEvents ApplicationsBindingSource As BindingSource
    Friend WithEvents TitleTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents NameTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents FilePathTextBoxColumn As DataGridViewTextBoxColumn
End Class
