<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UnitsFileEditor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UnitsFileEditor))
        Me.UnitsBindingNavigator = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.UnitsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.SaveToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorAddNewItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorAddNewItemBefore = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorAddNewItemAfter = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.UndoToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.CopyToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.PasteToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorDeleteItem = New System.Windows.Forms.ToolStripButton()
        Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ReloadToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.HelpToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.MoveDownButton = New System.Windows.Forms.Button()
        Me.MoveUpButton = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.SearchTextBox1 = New QW6Admin.SearchTextBox()
        Me.UnitsDataGridViewEx = New QW6Admin.DataGridViewEx()
        Me.UnitValueTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.UnitDescriptionTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.UnitsBindingNavigator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UnitsBindingNavigator.SuspendLayout()
        CType(Me.UnitsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.UnitsDataGridViewEx, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UnitsBindingNavigator
        '
        Me.UnitsBindingNavigator.AddNewItem = Nothing
        Me.UnitsBindingNavigator.BindingSource = Me.UnitsBindingSource
        Me.UnitsBindingNavigator.CountItem = Nothing
        Me.UnitsBindingNavigator.DeleteItem = Nothing
        Me.UnitsBindingNavigator.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.UnitsBindingNavigator.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.UnitsBindingNavigator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveToolStripButton, Me.toolStripSeparator1, Me.BindingNavigatorAddNewItem, Me.BindingNavigatorAddNewItemBefore, Me.BindingNavigatorAddNewItemAfter, Me.ToolStripSeparator3, Me.UndoToolStripButton, Me.ToolStripSeparator4, Me.CopyToolStripButton, Me.PasteToolStripButton, Me.BindingNavigatorDeleteItem, Me.toolStripSeparator, Me.ReloadToolStripButton, Me.ToolStripSeparator2, Me.HelpToolStripButton})
        Me.UnitsBindingNavigator.Location = New System.Drawing.Point(0, 0)
        Me.UnitsBindingNavigator.MoveFirstItem = Nothing
        Me.UnitsBindingNavigator.MoveLastItem = Nothing
        Me.UnitsBindingNavigator.MoveNextItem = Nothing
        Me.UnitsBindingNavigator.MovePreviousItem = Nothing
        Me.UnitsBindingNavigator.Name = "UnitsBindingNavigator"
        Me.UnitsBindingNavigator.Padding = New System.Windows.Forms.Padding(3, 0, 1, 0)
        Me.UnitsBindingNavigator.PositionItem = Nothing
        Me.UnitsBindingNavigator.Size = New System.Drawing.Size(727, 27)
        Me.UnitsBindingNavigator.TabIndex = 17
        Me.UnitsBindingNavigator.Text = "BindingNavigator1"
        '
        'SaveToolStripButton
        '
        Me.SaveToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveToolStripButton.Image = CType(resources.GetObject("SaveToolStripButton.Image"), System.Drawing.Image)
        Me.SaveToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveToolStripButton.Name = "SaveToolStripButton"
        Me.SaveToolStripButton.Size = New System.Drawing.Size(24, 24)
        Me.SaveToolStripButton.Text = "&Save"
        '
        'toolStripSeparator1
        '
        Me.toolStripSeparator1.Name = "toolStripSeparator1"
        Me.toolStripSeparator1.Size = New System.Drawing.Size(6, 27)
        '
        'BindingNavigatorAddNewItem
        '
        Me.BindingNavigatorAddNewItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorAddNewItem.Image = My.Resources.Resources.TableRowAdd16x16
        Me.BindingNavigatorAddNewItem.Name = "BindingNavigatorAddNewItem"
        Me.BindingNavigatorAddNewItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorAddNewItem.Size = New System.Drawing.Size(24, 24)
        Me.BindingNavigatorAddNewItem.Text = "Add new"
        '
        'BindingNavigatorAddNewItemBefore
        '
        Me.BindingNavigatorAddNewItemBefore.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorAddNewItemBefore.Image = My.Resources.Resources.TableRowAddBefore16x16
        Me.BindingNavigatorAddNewItemBefore.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BindingNavigatorAddNewItemBefore.Name = "BindingNavigatorAddNewItemBefore"
        Me.BindingNavigatorAddNewItemBefore.Size = New System.Drawing.Size(24, 24)
        Me.BindingNavigatorAddNewItemBefore.Text = "Add new before"
        '
        'BindingNavigatorAddNewItemAfter
        '
        Me.BindingNavigatorAddNewItemAfter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorAddNewItemAfter.Image = My.Resources.Resources.TableRowAddAfter16x16
        Me.BindingNavigatorAddNewItemAfter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BindingNavigatorAddNewItemAfter.Name = "BindingNavigatorAddNewItemAfter"
        Me.BindingNavigatorAddNewItemAfter.Size = New System.Drawing.Size(24, 24)
        Me.BindingNavigatorAddNewItemAfter.Text = "Add new after"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 27)
        '
        'UndoToolStripButton
        '
        Me.UndoToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.UndoToolStripButton.Image = My.Resources.Resources.Undo16x16
        Me.UndoToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.UndoToolStripButton.Name = "UndoToolStripButton"
        Me.UndoToolStripButton.Size = New System.Drawing.Size(24, 24)
        Me.UndoToolStripButton.Text = "Undo"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 27)
        '
        'CopyToolStripButton
        '
        Me.CopyToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CopyToolStripButton.Image = CType(resources.GetObject("CopyToolStripButton.Image"), System.Drawing.Image)
        Me.CopyToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CopyToolStripButton.Name = "CopyToolStripButton"
        Me.CopyToolStripButton.Size = New System.Drawing.Size(24, 24)
        Me.CopyToolStripButton.Text = "&Copy row"
        '
        'PasteToolStripButton
        '
        Me.PasteToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PasteToolStripButton.Image = CType(resources.GetObject("PasteToolStripButton.Image"), System.Drawing.Image)
        Me.PasteToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PasteToolStripButton.Name = "PasteToolStripButton"
        Me.PasteToolStripButton.Size = New System.Drawing.Size(24, 24)
        Me.PasteToolStripButton.Text = "&Paste row"
        '
        'BindingNavigatorDeleteItem
        '
        Me.BindingNavigatorDeleteItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorDeleteItem.Image = CType(resources.GetObject("BindingNavigatorDeleteItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorDeleteItem.Name = "BindingNavigatorDeleteItem"
        Me.BindingNavigatorDeleteItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorDeleteItem.Size = New System.Drawing.Size(24, 24)
        Me.BindingNavigatorDeleteItem.Text = "Delete row"
        '
        'toolStripSeparator
        '
        Me.toolStripSeparator.Name = "toolStripSeparator"
        Me.toolStripSeparator.Size = New System.Drawing.Size(6, 27)
        '
        'ReloadToolStripButton
        '
        Me.ReloadToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ReloadToolStripButton.Image = My.Resources.Resources.Relace16x16
        Me.ReloadToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ReloadToolStripButton.Name = "ReloadToolStripButton"
        Me.ReloadToolStripButton.Size = New System.Drawing.Size(24, 24)
        Me.ReloadToolStripButton.ToolTipText = "Load default units of measure data"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 27)
        '
        'HelpToolStripButton
        '
        Me.HelpToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.HelpToolStripButton.Image = CType(resources.GetObject("HelpToolStripButton.Image"), System.Drawing.Image)
        Me.HelpToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.HelpToolStripButton.Name = "HelpToolStripButton"
        Me.HelpToolStripButton.Size = New System.Drawing.Size(24, 24)
        Me.HelpToolStripButton.Text = "He&lp"
        '
        'MoveDownButton
        '
        Me.MoveDownButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MoveDownButton.Location = New System.Drawing.Point(628, 104)
        Me.MoveDownButton.Name = "MoveDownButton"
        Me.MoveDownButton.Size = New System.Drawing.Size(87, 39)
        Me.MoveDownButton.TabIndex = 37
        Me.MoveDownButton.Text = "Move Down"
        Me.MoveDownButton.UseVisualStyleBackColor = True
        '
        'MoveUpButton
        '
        Me.MoveUpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MoveUpButton.Location = New System.Drawing.Point(628, 65)
        Me.MoveUpButton.Name = "MoveUpButton"
        Me.MoveUpButton.Size = New System.Drawing.Size(87, 39)
        Me.MoveUpButton.TabIndex = 36
        Me.MoveUpButton.Text = "Move Up"
        Me.MoveUpButton.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.SaveButton, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.CloseButton, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(545, 526)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(170, 47)
        Me.TableLayoutPanel1.TabIndex = 38
        '
        'SaveButton
        '
        Me.SaveButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.SaveButton.Location = New System.Drawing.Point(3, 5)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(78, 37)
        Me.SaveButton.TabIndex = 0
        Me.SaveButton.Text = "Save"
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CloseButton.Location = New System.Drawing.Point(88, 5)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(78, 37)
        Me.CloseButton.TabIndex = 1
        Me.CloseButton.Text = "Close"
        '
        'SearchTextBox1
        '
        Me.SearchTextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SearchTextBox1.Location = New System.Drawing.Point(9, 33)
        Me.SearchTextBox1.Name = "SearchTextBox1"
        Me.SearchTextBox1.PlaceholderText = "Find..."
        Me.SearchTextBox1.Size = New System.Drawing.Size(611, 23)
        Me.SearchTextBox1.TabIndex = 39
        '
        'UnitsDataGridViewEx
        '
        Me.UnitsDataGridViewEx.AllowDrop = True
        Me.UnitsDataGridViewEx.AllowMultiRowDrag = True
        Me.UnitsDataGridViewEx.AllowUserToAddRows = False
        Me.UnitsDataGridViewEx.AllowUserToDeleteRows = False
        Me.UnitsDataGridViewEx.AllowUserToResizeColumns = False
        Me.UnitsDataGridViewEx.AllowUserToResizeRows = False
        Me.UnitsDataGridViewEx.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UnitsDataGridViewEx.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.UnitsDataGridViewEx.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.UnitsDataGridViewEx.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.UnitValueTextBoxColumn, Me.UnitDescriptionTextBoxColumn})
        Me.UnitsDataGridViewEx.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.UnitsDataGridViewEx.Location = New System.Drawing.Point(9, 65)
        Me.UnitsDataGridViewEx.Name = "UnitsDataGridViewEx"
        Me.UnitsDataGridViewEx.RowHeadersVisible = False
        Me.UnitsDataGridViewEx.RowHeadersWidth = 51
        Me.UnitsDataGridViewEx.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.UnitsDataGridViewEx.Size = New System.Drawing.Size(611, 445)
        Me.UnitsDataGridViewEx.TabIndex = 18
        '
        'UnitValueTextBoxColumn
        '
        Me.UnitValueTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.UnitValueTextBoxColumn.DataPropertyName = "Value"
        Me.UnitValueTextBoxColumn.HeaderText = "Unit"
        Me.UnitValueTextBoxColumn.MinimumWidth = 6
        Me.UnitValueTextBoxColumn.Name = "UnitValueTextBoxColumn"
        Me.UnitValueTextBoxColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.UnitValueTextBoxColumn.Width = 35
        '
        'UnitDescriptionTextBoxColumn
        '
        Me.UnitDescriptionTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.UnitDescriptionTextBoxColumn.DataPropertyName = "Description"
        Me.UnitDescriptionTextBoxColumn.HeaderText = "Description"
        Me.UnitDescriptionTextBoxColumn.MinimumWidth = 6
        Me.UnitDescriptionTextBoxColumn.Name = "UnitDescriptionTextBoxColumn"
        Me.UnitDescriptionTextBoxColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'UnitsFileEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SearchTextBox1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.MoveDownButton)
        Me.Controls.Add(Me.MoveUpButton)
        Me.Controls.Add(Me.UnitsDataGridViewEx)
        Me.Controls.Add(Me.UnitsBindingNavigator)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "UnitsFileEditor"
        Me.Size = New System.Drawing.Size(727, 577)
        CType(Me.UnitsBindingNavigator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UnitsBindingNavigator.ResumeLayout(False)
        CType(Me.UnitsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.UnitsDataGridViewEx, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents UnitsBindingSource As BindingSource
    Friend WithEvents UnitsBindingNavigator As BindingNavigator
    Friend WithEvents BindingNavigatorDeleteItem As ToolStripButton
    Friend WithEvents SaveToolStripButton As ToolStripButton
    Friend WithEvents toolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ReloadToolStripButton As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents toolStripSeparator As ToolStripSeparator
    Friend WithEvents HelpToolStripButton As ToolStripButton
    Friend WithEvents BindingNavigatorAddNewItemAfter As ToolStripButton
    Friend WithEvents BindingNavigatorAddNewItemBefore As ToolStripButton
    Friend WithEvents BindingNavigatorAddNewItem As ToolStripButton
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents UnitsDataGridViewEx As DataGridViewEx
    Friend WithEvents MoveDownButton As Button
    Friend WithEvents MoveUpButton As Button
    Friend WithEvents CopyToolStripButton As ToolStripButton
    Friend WithEvents PasteToolStripButton As ToolStripButton
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents SaveButton As Button
    Friend WithEvents CloseButton As Button
    Friend WithEvents UndoToolStripButton As ToolStripButton
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents SearchTextBox1 As SearchTextBox
    Friend WithEvents UnitValueTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents UnitDescriptionTextBoxColumn As DataGridViewTextBoxColumn
End Class
