<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StatisticsEditor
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
        Me.components = New System.ComponentModel.Container
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.FilterHiddenTextBox = New QW6Admin.SearchTextBox
        Me.FilterVisibleTextBox = New QW6Admin.SearchTextBox
        Me.HiddenItemsDataGridViewEx = New QW6Admin.DataGridViewEx
        Me.VisibleItemsIDColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.VisibleItemsDescriptionColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.VisibleItemsAbbreviationColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.VisibleItemsDataGridViewEx = New QW6Admin.DataGridViewEx
        Me.HiddenItemIDColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.HiddenItemDescriptionColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.HiddenItemAbbreviationColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.AddButton = New System.Windows.Forms.Button
        Me.RemoveButton = New System.Windows.Forms.Button
        Me.MoveUpButton = New System.Windows.Forms.Button
        Me.MoveDownButton = New System.Windows.Forms.Button
        Me.HiddenStatsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.VisibleStatsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.CloseButton = New System.Windows.Forms.Button
        Me.SaveButton = New System.Windows.Forms.Button
        Me.LoadButton = New System.Windows.Forms.Button
        Me.LoadDefaultButton = New System.Windows.Forms.Button
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.HiddenItemsDataGridViewEx, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VisibleItemsDataGridViewEx, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HiddenStatsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VisibleStatsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 94.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 95.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.FilterHiddenTextBox, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.FilterVisibleTextBox, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.HiddenItemsDataGridViewEx, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.VisibleItemsDataGridViewEx, 2, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.AddButton, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.RemoveButton, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.MoveUpButton, 3, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.MoveDownButton, 3, 4)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(4, 4)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 259.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(885, 569)
        Me.TableLayoutPanel1.TabIndex = 11
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(4, 0)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(340, 17)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Available Statistics"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(446, 0)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(118, 17)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Selected Statistics"
        '
        'FilterHiddenTextBox
        '
        Me.FilterHiddenTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilterHiddenTextBox.Location = New System.Drawing.Point(4, 21)
        Me.FilterHiddenTextBox.Margin = New System.Windows.Forms.Padding(4)
        Me.FilterHiddenTextBox.Name = "FilterHiddenTextBox"
        Me.FilterHiddenTextBox.PlaceholderText = "Filter..."
        Me.FilterHiddenTextBox.Size = New System.Drawing.Size(340, 25)
        Me.FilterHiddenTextBox.TabIndex = 9
        '
        'FilterVisibleTextBox
        '
        Me.FilterVisibleTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilterVisibleTextBox.Location = New System.Drawing.Point(446, 21)
        Me.FilterVisibleTextBox.Margin = New System.Windows.Forms.Padding(4)
        Me.FilterVisibleTextBox.Name = "FilterVisibleTextBox"
        Me.FilterVisibleTextBox.PlaceholderText = "Filter..."
        Me.FilterVisibleTextBox.Size = New System.Drawing.Size(340, 25)
        Me.FilterVisibleTextBox.TabIndex = 10
        '
        'HiddenItemsDataGridViewEx
        '
        Me.HiddenItemsDataGridViewEx.AllowMultiRowDrag = False
        Me.HiddenItemsDataGridViewEx.AllowUserToAddRows = False
        Me.HiddenItemsDataGridViewEx.AllowUserToDeleteRows = False
        Me.HiddenItemsDataGridViewEx.AllowUserToResizeColumns = False
        Me.HiddenItemsDataGridViewEx.AllowUserToResizeRows = False
        Me.HiddenItemsDataGridViewEx.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.HiddenItemsDataGridViewEx.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.VisibleItemsIDColumn, Me.VisibleItemsDescriptionColumn, Me.VisibleItemsAbbreviationColumn})
        Me.HiddenItemsDataGridViewEx.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HiddenItemsDataGridViewEx.Location = New System.Drawing.Point(4, 54)
        Me.HiddenItemsDataGridViewEx.Margin = New System.Windows.Forms.Padding(4)
        Me.HiddenItemsDataGridViewEx.Name = "HiddenItemsDataGridViewEx"
        Me.HiddenItemsDataGridViewEx.ReadOnly = True
        Me.HiddenItemsDataGridViewEx.RowHeadersVisible = False
        Me.TableLayoutPanel1.SetRowSpan(Me.HiddenItemsDataGridViewEx, 2)
        Me.HiddenItemsDataGridViewEx.Size = New System.Drawing.Size(340, 511)
        Me.HiddenItemsDataGridViewEx.TabIndex = 12
        '
        'VisibleItemsIDColumn
        '
        Me.VisibleItemsIDColumn.DataPropertyName = "ID"
        Me.VisibleItemsIDColumn.HeaderText = "ID"
        Me.VisibleItemsIDColumn.Name = "VisibleItemsIDColumn"
        Me.VisibleItemsIDColumn.ReadOnly = True
        Me.VisibleItemsIDColumn.Visible = False
        '
        'VisibleItemsDescriptionColumn
        '
        Me.VisibleItemsDescriptionColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.VisibleItemsDescriptionColumn.DataPropertyName = "Description"
        Me.VisibleItemsDescriptionColumn.HeaderText = "Description"
        Me.VisibleItemsDescriptionColumn.Name = "VisibleItemsDescriptionColumn"
        Me.VisibleItemsDescriptionColumn.ReadOnly = True
        '
        'VisibleItemsAbbreviationColumn
        '
        Me.VisibleItemsAbbreviationColumn.HeaderText = "Abbreviation"
        Me.VisibleItemsAbbreviationColumn.Name = "VisibleItemsAbbreviationColumn"
        Me.VisibleItemsAbbreviationColumn.ReadOnly = True
        '
        'VisibleItemsDataGridViewEx
        '
        Me.VisibleItemsDataGridViewEx.AllowMultiRowDrag = False
        Me.VisibleItemsDataGridViewEx.AllowUserToAddRows = False
        Me.VisibleItemsDataGridViewEx.AllowUserToDeleteRows = False
        Me.VisibleItemsDataGridViewEx.AllowUserToResizeColumns = False
        Me.VisibleItemsDataGridViewEx.AllowUserToResizeRows = False
        Me.VisibleItemsDataGridViewEx.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.VisibleItemsDataGridViewEx.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.HiddenItemIDColumn, Me.HiddenItemDescriptionColumn, Me.HiddenItemAbbreviationColumn})
        Me.VisibleItemsDataGridViewEx.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VisibleItemsDataGridViewEx.Location = New System.Drawing.Point(446, 54)
        Me.VisibleItemsDataGridViewEx.Margin = New System.Windows.Forms.Padding(4)
        Me.VisibleItemsDataGridViewEx.Name = "VisibleItemsDataGridViewEx"
        Me.VisibleItemsDataGridViewEx.ReadOnly = True
        Me.VisibleItemsDataGridViewEx.RowHeadersVisible = False
        Me.TableLayoutPanel1.SetRowSpan(Me.VisibleItemsDataGridViewEx, 2)
        Me.VisibleItemsDataGridViewEx.Size = New System.Drawing.Size(340, 511)
        Me.VisibleItemsDataGridViewEx.TabIndex = 11
        '
        'HiddenItemIDColumn
        '
        Me.HiddenItemIDColumn.DataPropertyName = "ID"
        Me.HiddenItemIDColumn.HeaderText = "ID"
        Me.HiddenItemIDColumn.Name = "HiddenItemIDColumn"
        Me.HiddenItemIDColumn.ReadOnly = True
        Me.HiddenItemIDColumn.Visible = False
        '
        'HiddenItemDescriptionColumn
        '
        Me.HiddenItemDescriptionColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.HiddenItemDescriptionColumn.DataPropertyName = "Description"
        Me.HiddenItemDescriptionColumn.HeaderText = "Description"
        Me.HiddenItemDescriptionColumn.Name = "HiddenItemDescriptionColumn"
        Me.HiddenItemDescriptionColumn.ReadOnly = True
        Me.HiddenItemDescriptionColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'HiddenItemAbbreviationColumn
        '
        Me.HiddenItemAbbreviationColumn.HeaderText = "Abbreviation"
        Me.HiddenItemAbbreviationColumn.Name = "HiddenItemAbbreviationColumn"
        Me.HiddenItemAbbreviationColumn.ReadOnly = True
        Me.HiddenItemAbbreviationColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'AddButton
        '
        Me.AddButton.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.AddButton.Location = New System.Drawing.Point(352, 276)
        Me.AddButton.Margin = New System.Windows.Forms.Padding(4)
        Me.AddButton.Name = "AddButton"
        Me.AddButton.Size = New System.Drawing.Size(86, 30)
        Me.AddButton.TabIndex = 13
        Me.AddButton.Text = "Add >>"
        Me.AddButton.UseVisualStyleBackColor = True
        '
        'RemoveButton
        '
        Me.RemoveButton.Dock = System.Windows.Forms.DockStyle.Top
        Me.RemoveButton.Location = New System.Drawing.Point(352, 314)
        Me.RemoveButton.Margin = New System.Windows.Forms.Padding(4)
        Me.RemoveButton.Name = "RemoveButton"
        Me.RemoveButton.Size = New System.Drawing.Size(86, 30)
        Me.RemoveButton.TabIndex = 14
        Me.RemoveButton.Text = "<< Remove"
        Me.RemoveButton.UseVisualStyleBackColor = True
        '
        'MoveUpButton
        '
        Me.MoveUpButton.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.MoveUpButton.Location = New System.Drawing.Point(794, 276)
        Me.MoveUpButton.Margin = New System.Windows.Forms.Padding(4)
        Me.MoveUpButton.Name = "MoveUpButton"
        Me.MoveUpButton.Size = New System.Drawing.Size(87, 30)
        Me.MoveUpButton.TabIndex = 15
        Me.MoveUpButton.Text = "Move Up"
        Me.MoveUpButton.UseVisualStyleBackColor = True
        '
        'MoveDownButton
        '
        Me.MoveDownButton.Dock = System.Windows.Forms.DockStyle.Top
        Me.MoveDownButton.Location = New System.Drawing.Point(794, 314)
        Me.MoveDownButton.Margin = New System.Windows.Forms.Padding(4)
        Me.MoveDownButton.Name = "MoveDownButton"
        Me.MoveDownButton.Size = New System.Drawing.Size(87, 30)
        Me.MoveDownButton.TabIndex = 16
        Me.MoveDownButton.Text = "Move Down"
        Me.MoveDownButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CloseButton.Location = New System.Drawing.Point(316, 4)
        Me.CloseButton.Margin = New System.Windows.Forms.Padding(4)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(92, 34)
        Me.CloseButton.TabIndex = 12
        Me.CloseButton.Text = "Close"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'SaveButton
        '
        Me.SaveButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SaveButton.Location = New System.Drawing.Point(220, 4)
        Me.SaveButton.Margin = New System.Windows.Forms.Padding(4)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(88, 34)
        Me.SaveButton.TabIndex = 13
        Me.SaveButton.Text = "Save"
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'LoadButton
        '
        Me.LoadButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LoadButton.Location = New System.Drawing.Point(4, 4)
        Me.LoadButton.Margin = New System.Windows.Forms.Padding(4)
        Me.LoadButton.Name = "LoadButton"
        Me.LoadButton.Size = New System.Drawing.Size(88, 34)
        Me.LoadButton.TabIndex = 14
        Me.LoadButton.Text = "Load"
        Me.LoadButton.UseVisualStyleBackColor = True
        '
        'LoadDefaultButton
        '
        Me.LoadDefaultButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LoadDefaultButton.Location = New System.Drawing.Point(100, 4)
        Me.LoadDefaultButton.Margin = New System.Windows.Forms.Padding(4)
        Me.LoadDefaultButton.Name = "LoadDefaultButton"
        Me.LoadDefaultButton.Size = New System.Drawing.Size(112, 34)
        Me.LoadDefaultButton.TabIndex = 15
        Me.LoadDefaultButton.Text = "Load Default"
        Me.LoadDefaultButton.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.ColumnCount = 4
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel2.Controls.Add(Me.LoadButton, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.CloseButton, 3, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.SaveButton, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.LoadDefaultButton, 1, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(477, 578)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(4)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(412, 42)
        Me.TableLayoutPanel2.TabIndex = 16
        '
        'StatisticsEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "StatisticsEditor"
        Me.Size = New System.Drawing.Size(892, 626)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.HiddenItemsDataGridViewEx, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VisibleItemsDataGridViewEx, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HiddenStatsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VisibleStatsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HiddenStatsBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents FilterHiddenTextBox As SearchTextBox
    Friend WithEvents FilterVisibleTextBox As SearchTextBox
    Friend WithEvents VisibleStatsBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents LoadButton As System.Windows.Forms.Button
    Friend WithEvents LoadDefaultButton As System.Windows.Forms.Button
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents MoveUpButton As System.Windows.Forms.Button
    Friend WithEvents MoveDownButton As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents HiddenItemsDataGridViewEx As QW6Admin.DataGridViewEx
    Friend WithEvents VisibleItemsIDColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VisibleItemsDescriptionColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VisibleItemsAbbreviationColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VisibleItemsDataGridViewEx As QW6Admin.DataGridViewEx
    Friend WithEvents HiddenItemIDColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HiddenItemDescriptionColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HiddenItemAbbreviationColumn As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
