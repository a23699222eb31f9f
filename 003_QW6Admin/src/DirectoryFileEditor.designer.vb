<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DirectoryFileEditor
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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CaptionTextBox = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.MoveDownButton = New System.Windows.Forms.Button()
        Me.MoveUpButton = New System.Windows.Forms.Button()
        Me.RemoveFileButton = New System.Windows.Forms.Button()
        Me.AddFileButton = New System.Windows.Forms.Button()
        Me.DirectoryBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.DirectoryItemBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ItemViewsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.DuplicateButton = New System.Windows.Forms.Button()
        Me.DirectoryItemsDataGridViewEx = New QW6Admin.DataGridViewEx()
        Me.SelectRowCheckboxColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ItemTitleColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ItemPathColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ViewNameDataColumn = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ReadOnlyCheckboxColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.AddFolderButton = New System.Windows.Forms.Button()
        CType(Me.DirectoryBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DirectoryItemBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemViewsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DirectoryItemsDataGridViewEx, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 83)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(108, 15)
        Me.Label2.TabIndex = 27
        Me.Label2.Text = "Directory File Items"
        '
        'CaptionTextBox
        '
        Me.CaptionTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CaptionTextBox.Location = New System.Drawing.Point(13, 39)
        Me.CaptionTextBox.Name = "CaptionTextBox"
        Me.CaptionTextBox.Size = New System.Drawing.Size(820, 23)
        Me.CaptionTextBox.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(49, 15)
        Me.Label1.TabIndex = 25
        Me.Label1.Text = "Caption"
        '
        'MoveDownButton
        '
        Me.MoveDownButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MoveDownButton.Location = New System.Drawing.Point(838, 267)
        Me.MoveDownButton.Name = "MoveDownButton"
        Me.MoveDownButton.Size = New System.Drawing.Size(87, 33)
        Me.MoveDownButton.TabIndex = 7
        Me.MoveDownButton.Text = "Move Down"
        Me.MoveDownButton.UseVisualStyleBackColor = True
        '
        'MoveUpButton
        '
        Me.MoveUpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MoveUpButton.Location = New System.Drawing.Point(838, 234)
        Me.MoveUpButton.Name = "MoveUpButton"
        Me.MoveUpButton.Size = New System.Drawing.Size(87, 33)
        Me.MoveUpButton.TabIndex = 6
        Me.MoveUpButton.Text = "Move Up"
        Me.MoveUpButton.UseVisualStyleBackColor = True
        '
        'RemoveFileButton
        '
        Me.RemoveFileButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RemoveFileButton.Location = New System.Drawing.Point(838, 168)
        Me.RemoveFileButton.Name = "RemoveFileButton"
        Me.RemoveFileButton.Size = New System.Drawing.Size(87, 33)
        Me.RemoveFileButton.TabIndex = 5
        Me.RemoveFileButton.Text = "Remove"
        Me.RemoveFileButton.UseVisualStyleBackColor = True
        '
        'AddFileButton
        '
        Me.AddFileButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddFileButton.Location = New System.Drawing.Point(838, 102)
        Me.AddFileButton.Name = "AddFileButton"
        Me.AddFileButton.Size = New System.Drawing.Size(87, 33)
        Me.AddFileButton.TabIndex = 3
        Me.AddFileButton.Text = "Add File(s)"
        Me.AddFileButton.UseVisualStyleBackColor = True
        '
        'DirectoryItemBindingSource
        '
        Me.DirectoryItemBindingSource.AllowNew = False
        '
        'ItemViewsBindingSource
        '
        Me.ItemViewsBindingSource.DataSource = Me.DirectoryItemBindingSource
        '
        'DuplicateButton
        '
        Me.DuplicateButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DuplicateButton.Enabled = False
        Me.DuplicateButton.Location = New System.Drawing.Point(838, 201)
        Me.DuplicateButton.Name = "DuplicateButton"
        Me.DuplicateButton.Size = New System.Drawing.Size(87, 33)
        Me.DuplicateButton.TabIndex = 28
        Me.DuplicateButton.Text = "Duplicate"
        Me.DuplicateButton.UseVisualStyleBackColor = True
        '
        'DirectoryItemsDataGridViewEx
        '
        Me.DirectoryItemsDataGridViewEx.AllowDrop = True
        Me.DirectoryItemsDataGridViewEx.AllowMultiRowDrag = False
        Me.DirectoryItemsDataGridViewEx.AllowUserToAddRows = False
        Me.DirectoryItemsDataGridViewEx.AllowUserToDeleteRows = False
        Me.DirectoryItemsDataGridViewEx.AllowUserToResizeRows = False
        Me.DirectoryItemsDataGridViewEx.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DirectoryItemsDataGridViewEx.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DirectoryItemsDataGridViewEx.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DirectoryItemsDataGridViewEx.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DirectoryItemsDataGridViewEx.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.SelectRowCheckboxColumn, Me.ItemTitleColumn, Me.ItemPathColumn, Me.ViewNameDataColumn, Me.ReadOnlyCheckboxColumn})
        Me.DirectoryItemsDataGridViewEx.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DirectoryItemsDataGridViewEx.Location = New System.Drawing.Point(13, 102)
        Me.DirectoryItemsDataGridViewEx.MultiSelect = False
        Me.DirectoryItemsDataGridViewEx.Name = "DirectoryItemsDataGridViewEx"
        Me.DirectoryItemsDataGridViewEx.RowHeadersVisible = False
        Me.DirectoryItemsDataGridViewEx.RowHeadersWidth = 51
        Me.DirectoryItemsDataGridViewEx.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DirectoryItemsDataGridViewEx.Size = New System.Drawing.Size(819, 501)
        Me.DirectoryItemsDataGridViewEx.TabIndex = 8
        '
        'SelectRowCheckboxColumn
        '
        Me.SelectRowCheckboxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.SelectRowCheckboxColumn.DataPropertyName = "Selected"
        Me.SelectRowCheckboxColumn.HeaderText = ""
        Me.SelectRowCheckboxColumn.MinimumWidth = 6
        Me.SelectRowCheckboxColumn.Name = "SelectRowCheckboxColumn"
        Me.SelectRowCheckboxColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.SelectRowCheckboxColumn.ToolTipText = "Toggle row selection"
        Me.SelectRowCheckboxColumn.Width = 22
        '
        'ItemTitleColumn
        '
        Me.ItemTitleColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ItemTitleColumn.DataPropertyName = "Title"
        Me.ItemTitleColumn.HeaderText = "Title"
        Me.ItemTitleColumn.MinimumWidth = 6
        Me.ItemTitleColumn.Name = "ItemTitleColumn"
        Me.ItemTitleColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ItemTitleColumn.Width = 36
        '
        'ItemPathColumn
        '
        Me.ItemPathColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ItemPathColumn.DataPropertyName = "Filename"
        Me.ItemPathColumn.HeaderText = "Filename"
        Me.ItemPathColumn.MinimumWidth = 6
        Me.ItemPathColumn.Name = "ItemPathColumn"
        Me.ItemPathColumn.ReadOnly = True
        Me.ItemPathColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'ViewNameDataColumn
        '
        Me.ViewNameDataColumn.HeaderText = "View"
        Me.ViewNameDataColumn.Name = "ViewNameDataColumn"
        Me.ViewNameDataColumn.Width = 38
        '
        'ReadOnlyCheckboxColumn
        '
        Me.ReadOnlyCheckboxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ReadOnlyCheckboxColumn.DataPropertyName = "ReadOnly"
        Me.ReadOnlyCheckboxColumn.HeaderText = "Read-Only"
        Me.ReadOnlyCheckboxColumn.MinimumWidth = 6
        Me.ReadOnlyCheckboxColumn.Name = "ReadOnlyCheckboxColumn"
        Me.ReadOnlyCheckboxColumn.Width = 69
        '
        'AddFolderButton
        '
        Me.AddFolderButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddFolderButton.Location = New System.Drawing.Point(838, 135)
        Me.AddFolderButton.Name = "AddFolderButton"
        Me.AddFolderButton.Size = New System.Drawing.Size(87, 33)
        Me.AddFolderButton.TabIndex = 29
        Me.AddFolderButton.Text = "Add Folder"
        Me.AddFolderButton.UseVisualStyleBackColor = True
        '
        'DirectoryFileEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.AddFolderButton)
        Me.Controls.Add(Me.DuplicateButton)
        Me.Controls.Add(Me.DirectoryItemsDataGridViewEx)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CaptionTextBox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.MoveDownButton)
        Me.Controls.Add(Me.MoveUpButton)
        Me.Controls.Add(Me.RemoveFileButton)
        Me.Controls.Add(Me.AddFileButton)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "DirectoryFileEditor"
        Me.Padding = New System.Windows.Forms.Padding(9, 9, 9, 9)
        Me.Size = New System.Drawing.Size(939, 615)
        CType(Me.DirectoryBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DirectoryItemBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemViewsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DirectoryItemsDataGridViewEx, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label2 As Label
    Friend WithEvents CaptionTextBox As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents MoveDownButton As Button
    Friend WithEvents MoveUpButton As Button
    Friend WithEvents RemoveFileButton As Button
    Friend WithEvents AddFileButton As Button
    Friend WithEvents DirectoryBindingSource As BindingSource
    Friend WithEvents DirectoryItemsDataGridViewEx As DataGridViewEx
    Friend WithEvents DirectoryItemBindingSource As BindingSource
    Friend WithEvents ItemViewsBindingSource As BindingSource
    Friend WithEvents DuplicateButton As Button
    Friend WithEvents SelectRowCheckboxColumn As DataGridViewCheckBoxColumn
    Friend WithEvents ItemTitleColumn As DataGridViewTextBoxColumn
    Friend WithEvents ItemPathColumn As DataGridViewTextBoxColumn
    Friend WithEvents ViewNameDataColumn As DataGridViewComboBoxColumn
    Friend WithEvents ReadOnlyCheckboxColumn As DataGridViewCheckBoxColumn
    Friend WithEvents AddFolderButton As Button

End Class
