Partial Class CompositeApplicationEditor
    Inherits System.Windows.Forms.UserControl

    '''<summary>
    '''Required by the Windows Form Designer
    '''</summary>
    Private components As System.ComponentModel.Container

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CompositeApplicationEditor))
        Dim GradientRenderStyle1 As GradientRenderStyle = New GradientRenderStyle()
        Dim GradientRenderStyle2 As GradientRenderStyle = New GradientRenderStyle()
        Dim GradientRenderStyle3 As GradientRenderStyle = New GradientRenderStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim ScriptViewModel1 As ScriptViewModel = New ScriptViewModel()
        Me.VariablesContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddNewVariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertVariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertVariableAfterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ImportVariablesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportVariablesToToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.DuplicateVariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyVariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteVariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteVariableAfterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteVariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.CopyDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.ReplaceDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FillDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectAllDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.RevertCellDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.VariablesBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ReferencesBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.VariablesBindingNavigator = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.BindingNavigatorCountItem = New System.Windows.Forms.ToolStripLabel()
        Me.BindingNavigatorAddNewItem = New System.Windows.Forms.ToolStripSplitButton()
        Me.AddNewNumericVariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddNewCalculatedVariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddNewRangeVariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddNewTextVariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddNewPopupVariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddNewLookupVariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddNewAverageVariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BindingNavigatorSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.FilterToolstripTextBox = New SearchToolStripTextBox(Me.components)
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.CopyToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.PasteToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorDeleteItem = New System.Windows.Forms.ToolStripButton()
        Me.UndoToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorMoveFirstItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMovePreviousItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorPositionItem = New System.Windows.Forms.ToolStripTextBox()
        Me.BindingNavigatorSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorMoveNextItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveLastItem = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.ScriptToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ArchiveApplicationToolstripButton = New System.Windows.Forms.ToolStripButton()
        Me.ApplicationPropertiesToolstripButton = New System.Windows.Forms.ToolStripButton()
        Me.toolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ReferencesPanelToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.HelpPanelToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.AuditLogsStripButton = New System.Windows.Forms.ToolStripButton()
        Me.AuditLogSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.OpenInQWButton = New System.Windows.Forms.ToolStripButton()
        Me.HelpToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.SupportActionsStripButton = New System.Windows.Forms.ToolStripButton()
        Me.PropertiesTabControl = New TabControlEx()
        Me.VariableViewTabPage = New System.Windows.Forms.TabPage()
        Me.VariableViewSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.VariableGridSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.VariableDetailsSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.PropViewDataGrid = New DataGridViewEx()
        Me.VariableNumberColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TypeColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LengthColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VariableViewPropertyGrid = New PropertyGridEx()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ReferencesDataGridView = New System.Windows.Forms.DataGridView()
        Me.DependencyTypeColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DependencyTypeNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DependencyPropertyNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DependencyPropertyValueColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.VariableViewHelpViewer = New HelpViewer()
        Me.GridViewTabPage = New System.Windows.Forms.TabPage()
        Me.GridViewSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.GridViewDataGrid = New System.Windows.Forms.DataGridView()
        Me.GridViewHelpViewer = New HelpViewer()
        Me.TemplateViewTabPage = New System.Windows.Forms.TabPage()
        Me.TemplateViewSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.TemplateViewPropertyGrid = New PropertyGridEx()
        Me.TemplateViewHelpViewer = New HelpViewer()
        Me.ScriptTabPage = New System.Windows.Forms.TabPage()
        Me.ScriptEditor1 = New ScriptEditor()
        Me.ChangeLogTabPage = New System.Windows.Forms.TabPage()
        Me.ChangeLogDataGridView = New System.Windows.Forms.DataGridView()
        Me.ChangeLogTimeStamp = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ChangeLogUserName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ChangeLogViewName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ChangeLogVersion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ChangeLogChangeType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ChangeLogSourceType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ChangeLogCategory = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ChangeLogPropName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ChangeLogOldValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ChangeLogNewValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MessageLogTabPage = New System.Windows.Forms.TabPage()
        Me.TextFileEditor1 = New TextFileEditor()
        Me.DocumentsTabPage = New System.Windows.Forms.TabPage()
        Me.ApplicationDocumentsView = New PELTENOR.DocComposer.UI.ApplicationDocumentsView()
        Me.VariablesContextMenuStrip.SuspendLayout()
        CType(Me.VariablesBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReferencesBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VariablesBindingNavigator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.VariablesBindingNavigator.SuspendLayout()
        Me.PropertiesTabControl.SuspendLayout()
        Me.VariableViewTabPage.SuspendLayout()
        CType(Me.VariableViewSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.VariableViewSplitContainer.Panel1.SuspendLayout()
        Me.VariableViewSplitContainer.Panel2.SuspendLayout()
        Me.VariableViewSplitContainer.SuspendLayout()
        CType(Me.VariableGridSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.VariableGridSplitContainer.Panel1.SuspendLayout()
        Me.VariableGridSplitContainer.Panel2.SuspendLayout()
        Me.VariableGridSplitContainer.SuspendLayout()
        CType(Me.VariableDetailsSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.VariableDetailsSplitContainer.Panel1.SuspendLayout()
        Me.VariableDetailsSplitContainer.Panel2.SuspendLayout()
        Me.VariableDetailsSplitContainer.SuspendLayout()
        CType(Me.PropViewDataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReferencesDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GridViewTabPage.SuspendLayout()
        CType(Me.GridViewSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GridViewSplitContainer.Panel1.SuspendLayout()
        Me.GridViewSplitContainer.Panel2.SuspendLayout()
        Me.GridViewSplitContainer.SuspendLayout()
        CType(Me.GridViewDataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TemplateViewTabPage.SuspendLayout()
        CType(Me.TemplateViewSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TemplateViewSplitContainer.Panel1.SuspendLayout()
        Me.TemplateViewSplitContainer.Panel2.SuspendLayout()
        Me.TemplateViewSplitContainer.SuspendLayout()
        Me.ScriptTabPage.SuspendLayout()
        Me.ChangeLogTabPage.SuspendLayout()
        CType(Me.ChangeLogDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MessageLogTabPage.SuspendLayout()
        Me.DocumentsTabPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'VariablesContextMenuStrip
        '
        Me.VariablesContextMenuStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.VariablesContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddNewVariableToolStripMenuItem, Me.InsertVariableToolStripMenuItem, Me.InsertVariableAfterToolStripMenuItem, Me.ToolStripSeparator1, Me.ImportVariablesToolStripMenuItem, Me.ExportVariablesToToolStripMenuItem, Me.ToolStripSeparator3, Me.DuplicateVariableToolStripMenuItem, Me.CopyVariableToolStripMenuItem, Me.PasteVariableToolStripMenuItem, Me.PasteVariableAfterToolStripMenuItem, Me.DeleteVariableToolStripMenuItem, Me.ToolStripSeparator8, Me.CopyDataToolStripMenuItem, Me.PasteDataToolStripMenuItem, Me.ToolStripSeparator10, Me.ReplaceDataToolStripMenuItem, Me.FillDataToolStripMenuItem, Me.SelectAllDataToolStripMenuItem, Me.ToolStripSeparator11, Me.RevertCellDataToolStripMenuItem})
        Me.VariablesContextMenuStrip.Name = "GridViewContextMenuStrip"
        Me.VariablesContextMenuStrip.Size = New System.Drawing.Size(271, 386)
        '
        'AddNewVariableToolStripMenuItem
        '
        Me.AddNewVariableToolStripMenuItem.Name = "AddNewVariableToolStripMenuItem"
        Me.AddNewVariableToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.Insert
        Me.AddNewVariableToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.AddNewVariableToolStripMenuItem.Text = "Add New Variable"
        '
        'InsertVariableToolStripMenuItem
        '
        Me.InsertVariableToolStripMenuItem.Name = "InsertVariableToolStripMenuItem"
        Me.InsertVariableToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Insert), System.Windows.Forms.Keys)
        Me.InsertVariableToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.InsertVariableToolStripMenuItem.Text = "Insert New Variable"
        '
        'InsertVariableAfterToolStripMenuItem
        '
        Me.InsertVariableAfterToolStripMenuItem.Name = "InsertVariableAfterToolStripMenuItem"
        Me.InsertVariableAfterToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Shift Or System.Windows.Forms.Keys.Insert), System.Windows.Forms.Keys)
        Me.InsertVariableAfterToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.InsertVariableAfterToolStripMenuItem.Text = "Insert Variable After"
        Me.InsertVariableAfterToolStripMenuItem.Visible = False
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(267, 6)
        '
        'ImportVariablesToolStripMenuItem
        '
        Me.ImportVariablesToolStripMenuItem.Name = "ImportVariablesToolStripMenuItem"
        Me.ImportVariablesToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.ImportVariablesToolStripMenuItem.Text = "Import Variable(s) From..."
        '
        'ExportVariablesToToolStripMenuItem
        '
        Me.ExportVariablesToToolStripMenuItem.Name = "ExportVariablesToToolStripMenuItem"
        Me.ExportVariablesToToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.ExportVariablesToToolStripMenuItem.Text = "Export Variable(s) To..."
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(267, 6)
        '
        'DuplicateVariableToolStripMenuItem
        '
        Me.DuplicateVariableToolStripMenuItem.Name = "DuplicateVariableToolStripMenuItem"
        Me.DuplicateVariableToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.DuplicateVariableToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.DuplicateVariableToolStripMenuItem.Text = "Duplicate Selected Variable(s)"
        '
        'CopyVariableToolStripMenuItem
        '
        Me.CopyVariableToolStripMenuItem.Name = "CopyVariableToolStripMenuItem"
        Me.CopyVariableToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.CopyVariableToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.CopyVariableToolStripMenuItem.Text = "Copy Variable(s)"
        '
        'PasteVariableToolStripMenuItem
        '
        Me.PasteVariableToolStripMenuItem.Name = "PasteVariableToolStripMenuItem"
        Me.PasteVariableToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.PasteVariableToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.PasteVariableToolStripMenuItem.Text = "Paste Variable(s) Before"
        '
        'PasteVariableAfterToolStripMenuItem
        '
        Me.PasteVariableAfterToolStripMenuItem.Name = "PasteVariableAfterToolStripMenuItem"
        Me.PasteVariableAfterToolStripMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.PasteVariableAfterToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.PasteVariableAfterToolStripMenuItem.Text = "Paste Variable(s) After"
        '
        'DeleteVariableToolStripMenuItem
        '
        Me.DeleteVariableToolStripMenuItem.Name = "DeleteVariableToolStripMenuItem"
        Me.DeleteVariableToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.DeleteVariableToolStripMenuItem.Text = "Delete Variable(s)"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(267, 6)
        '
        'CopyDataToolStripMenuItem
        '
        Me.CopyDataToolStripMenuItem.Enabled = False
        Me.CopyDataToolStripMenuItem.Name = "CopyDataToolStripMenuItem"
        Me.CopyDataToolStripMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.CopyDataToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.CopyDataToolStripMenuItem.Text = "Copy Value(s)"
        '
        'PasteDataToolStripMenuItem
        '
        Me.PasteDataToolStripMenuItem.Enabled = False
        Me.PasteDataToolStripMenuItem.Name = "PasteDataToolStripMenuItem"
        Me.PasteDataToolStripMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.PasteDataToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.PasteDataToolStripMenuItem.Text = "Paste Value(s)"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(267, 6)
        '
        'ReplaceDataToolStripMenuItem
        '
        Me.ReplaceDataToolStripMenuItem.Enabled = False
        Me.ReplaceDataToolStripMenuItem.Name = "ReplaceDataToolStripMenuItem"
        Me.ReplaceDataToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.ReplaceDataToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.ReplaceDataToolStripMenuItem.Text = "Find and Replace..."
        '
        'FillDataToolStripMenuItem
        '
        Me.FillDataToolStripMenuItem.Enabled = False
        Me.FillDataToolStripMenuItem.Name = "FillDataToolStripMenuItem"
        Me.FillDataToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.FillDataToolStripMenuItem.Text = "Fill with..."
        '
        'SelectAllDataToolStripMenuItem
        '
        Me.SelectAllDataToolStripMenuItem.Enabled = False
        Me.SelectAllDataToolStripMenuItem.Name = "SelectAllDataToolStripMenuItem"
        Me.SelectAllDataToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.SelectAllDataToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.SelectAllDataToolStripMenuItem.Text = "Select All"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(267, 6)
        '
        'RevertCellDataToolStripMenuItem
        '
        Me.RevertCellDataToolStripMenuItem.Name = "RevertCellDataToolStripMenuItem"
        Me.RevertCellDataToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.RevertCellDataToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.RevertCellDataToolStripMenuItem.Text = "Undo"
        '
        'VariablesBindingSource
        '
        Me.VariablesBindingSource.AllowNew = True
        '
        'ReferencesBindingSource
        '
        Me.ReferencesBindingSource.AllowNew = False
        '
        'VariablesBindingNavigator
        '
        Me.VariablesBindingNavigator.AddNewItem = Nothing
        Me.VariablesBindingNavigator.BindingSource = Me.VariablesBindingSource
        Me.VariablesBindingNavigator.CountItem = Me.BindingNavigatorCountItem
        Me.VariablesBindingNavigator.DeleteItem = Nothing
        Me.VariablesBindingNavigator.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.VariablesBindingNavigator.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.VariablesBindingNavigator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BindingNavigatorAddNewItem, Me.BindingNavigatorSeparator2, Me.FilterToolstripTextBox, Me.ToolStripSeparator2, Me.CopyToolStripButton, Me.PasteToolStripButton, Me.BindingNavigatorDeleteItem, Me.UndoToolStripButton, Me.ToolStripSeparator6, Me.BindingNavigatorMoveFirstItem, Me.BindingNavigatorMovePreviousItem, Me.BindingNavigatorSeparator, Me.BindingNavigatorPositionItem, Me.BindingNavigatorCountItem, Me.BindingNavigatorSeparator1, Me.BindingNavigatorMoveNextItem, Me.BindingNavigatorMoveLastItem, Me.ToolStripSeparator9, Me.ScriptToolStripButton, Me.ArchiveApplicationToolstripButton, Me.ApplicationPropertiesToolstripButton, Me.toolStripSeparator5, Me.ReferencesPanelToolStripButton, Me.HelpPanelToolStripButton, Me.ToolStripSeparator4, Me.AuditLogsStripButton, Me.AuditLogSeparator, Me.OpenInQWButton, Me.HelpToolStripButton, Me.SupportActionsStripButton})
        Me.VariablesBindingNavigator.Location = New System.Drawing.Point(0, 0)
        Me.VariablesBindingNavigator.MoveFirstItem = Me.BindingNavigatorMoveFirstItem
        Me.VariablesBindingNavigator.MoveLastItem = Me.BindingNavigatorMoveLastItem
        Me.VariablesBindingNavigator.MoveNextItem = Me.BindingNavigatorMoveNextItem
        Me.VariablesBindingNavigator.MovePreviousItem = Me.BindingNavigatorMovePreviousItem
        Me.VariablesBindingNavigator.Name = "VariablesBindingNavigator"
        Me.VariablesBindingNavigator.PositionItem = Me.BindingNavigatorPositionItem
        Me.VariablesBindingNavigator.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.VariablesBindingNavigator.Size = New System.Drawing.Size(961, 34)
        Me.VariablesBindingNavigator.TabIndex = 4
        Me.VariablesBindingNavigator.Text = "BindingNavigator1"
        '
        'BindingNavigatorCountItem
        '
        Me.BindingNavigatorCountItem.Name = "BindingNavigatorCountItem"
        Me.BindingNavigatorCountItem.Size = New System.Drawing.Size(35, 31)
        Me.BindingNavigatorCountItem.Text = "of {0}"
        Me.BindingNavigatorCountItem.ToolTipText = "Total number of items"
        '
        'BindingNavigatorAddNewItem
        '
        Me.BindingNavigatorAddNewItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddNewNumericVariableToolStripMenuItem, Me.AddNewCalculatedVariableToolStripMenuItem, Me.AddNewRangeVariableToolStripMenuItem, Me.AddNewTextVariableToolStripMenuItem, Me.AddNewPopupVariableToolStripMenuItem, Me.AddNewLookupVariableToolStripMenuItem, Me.AddNewAverageVariableToolStripMenuItem})
        Me.BindingNavigatorAddNewItem.Image = My.Resources.TableRowAdd16x16
        Me.BindingNavigatorAddNewItem.Margin = New System.Windows.Forms.Padding(4, 1, 0, 2)
        Me.BindingNavigatorAddNewItem.Name = "BindingNavigatorAddNewItem"
        Me.BindingNavigatorAddNewItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorAddNewItem.Size = New System.Drawing.Size(136, 31)
        Me.BindingNavigatorAddNewItem.Text = "Add New Variable"
        Me.BindingNavigatorAddNewItem.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'AddNewNumericVariableToolStripMenuItem
        '
        Me.AddNewNumericVariableToolStripMenuItem.Name = "AddNewNumericVariableToolStripMenuItem"
        Me.AddNewNumericVariableToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.AddNewNumericVariableToolStripMenuItem.Text = "Numeric Variable"
        '
        'AddNewCalculatedVariableToolStripMenuItem
        '
        Me.AddNewCalculatedVariableToolStripMenuItem.Name = "AddNewCalculatedVariableToolStripMenuItem"
        Me.AddNewCalculatedVariableToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.AddNewCalculatedVariableToolStripMenuItem.Text = "Calculated Variable"
        '
        'AddNewRangeVariableToolStripMenuItem
        '
        Me.AddNewRangeVariableToolStripMenuItem.Name = "AddNewRangeVariableToolStripMenuItem"
        Me.AddNewRangeVariableToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.AddNewRangeVariableToolStripMenuItem.Text = "Range Variable"
        '
        'AddNewTextVariableToolStripMenuItem
        '
        Me.AddNewTextVariableToolStripMenuItem.Name = "AddNewTextVariableToolStripMenuItem"
        Me.AddNewTextVariableToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.AddNewTextVariableToolStripMenuItem.Text = "Text Variable"
        '
        'AddNewPopupVariableToolStripMenuItem
        '
        Me.AddNewPopupVariableToolStripMenuItem.Name = "AddNewPopupVariableToolStripMenuItem"
        Me.AddNewPopupVariableToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.AddNewPopupVariableToolStripMenuItem.Text = "Popup Variable"
        '
        'AddNewLookupVariableToolStripMenuItem
        '
        Me.AddNewLookupVariableToolStripMenuItem.Name = "AddNewLookupVariableToolStripMenuItem"
        Me.AddNewLookupVariableToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.AddNewLookupVariableToolStripMenuItem.Text = "Lookup Variable"
        '
        'AddNewAverageVariableToolStripMenuItem
        '
        Me.AddNewAverageVariableToolStripMenuItem.Name = "AddNewAverageVariableToolStripMenuItem"
        Me.AddNewAverageVariableToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.AddNewAverageVariableToolStripMenuItem.Text = "Average Variable"
        '
        'BindingNavigatorSeparator2
        '
        Me.BindingNavigatorSeparator2.Name = "BindingNavigatorSeparator2"
        Me.BindingNavigatorSeparator2.Size = New System.Drawing.Size(6, 34)
        '
        'FilterToolstripTextBox
        '
        Me.FilterToolstripTextBox.AutoSize = False
        Me.FilterToolstripTextBox.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.FilterToolstripTextBox.Name = "FilterToolstripTextBox"
        Me.FilterToolstripTextBox.PlaceHolderText = "Filter Variables"
        Me.FilterToolstripTextBox.Size = New System.Drawing.Size(200, 31)
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 34)
        '
        'CopyToolStripButton
        '
        Me.CopyToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CopyToolStripButton.Image = CType(resources.GetObject("CopyToolStripButton.Image"), System.Drawing.Image)
        Me.CopyToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CopyToolStripButton.Name = "CopyToolStripButton"
        Me.CopyToolStripButton.Size = New System.Drawing.Size(24, 31)
        Me.CopyToolStripButton.Text = "&Copy"
        '
        'PasteToolStripButton
        '
        Me.PasteToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PasteToolStripButton.Image = CType(resources.GetObject("PasteToolStripButton.Image"), System.Drawing.Image)
        Me.PasteToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PasteToolStripButton.Name = "PasteToolStripButton"
        Me.PasteToolStripButton.Size = New System.Drawing.Size(24, 31)
        Me.PasteToolStripButton.Text = "&Paste"
        '
        'BindingNavigatorDeleteItem
        '
        Me.BindingNavigatorDeleteItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorDeleteItem.Image = CType(resources.GetObject("BindingNavigatorDeleteItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorDeleteItem.Name = "BindingNavigatorDeleteItem"
        Me.BindingNavigatorDeleteItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorDeleteItem.Size = New System.Drawing.Size(24, 31)
        Me.BindingNavigatorDeleteItem.Text = "Delete"
        '
        'UndoToolStripButton
        '
        Me.UndoToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.UndoToolStripButton.Image = My.Resources.Undo16x16
        Me.UndoToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.UndoToolStripButton.Name = "UndoToolStripButton"
        Me.UndoToolStripButton.Size = New System.Drawing.Size(24, 31)
        Me.UndoToolStripButton.Text = "Undo"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 34)
        '
        'BindingNavigatorMoveFirstItem
        '
        Me.BindingNavigatorMoveFirstItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveFirstItem.Image = CType(resources.GetObject("BindingNavigatorMoveFirstItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveFirstItem.Name = "BindingNavigatorMoveFirstItem"
        Me.BindingNavigatorMoveFirstItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveFirstItem.Size = New System.Drawing.Size(24, 31)
        Me.BindingNavigatorMoveFirstItem.Text = "Move first"
        '
        'BindingNavigatorMovePreviousItem
        '
        Me.BindingNavigatorMovePreviousItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMovePreviousItem.Image = CType(resources.GetObject("BindingNavigatorMovePreviousItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMovePreviousItem.Name = "BindingNavigatorMovePreviousItem"
        Me.BindingNavigatorMovePreviousItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMovePreviousItem.Size = New System.Drawing.Size(24, 31)
        Me.BindingNavigatorMovePreviousItem.Text = "Move previous"
        '
        'BindingNavigatorSeparator
        '
        Me.BindingNavigatorSeparator.Name = "BindingNavigatorSeparator"
        Me.BindingNavigatorSeparator.Size = New System.Drawing.Size(6, 34)
        '
        'BindingNavigatorPositionItem
        '
        Me.BindingNavigatorPositionItem.AccessibleName = "Position"
        Me.BindingNavigatorPositionItem.AutoSize = False
        Me.BindingNavigatorPositionItem.Name = "BindingNavigatorPositionItem"
        Me.BindingNavigatorPositionItem.Size = New System.Drawing.Size(50, 23)
        Me.BindingNavigatorPositionItem.Text = "0"
        Me.BindingNavigatorPositionItem.ToolTipText = "Current position"
        '
        'BindingNavigatorSeparator1
        '
        Me.BindingNavigatorSeparator1.Name = "BindingNavigatorSeparator1"
        Me.BindingNavigatorSeparator1.Size = New System.Drawing.Size(6, 34)
        '
        'BindingNavigatorMoveNextItem
        '
        Me.BindingNavigatorMoveNextItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveNextItem.Image = CType(resources.GetObject("BindingNavigatorMoveNextItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveNextItem.Name = "BindingNavigatorMoveNextItem"
        Me.BindingNavigatorMoveNextItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveNextItem.Size = New System.Drawing.Size(24, 31)
        Me.BindingNavigatorMoveNextItem.Text = "Move next"
        '
        'BindingNavigatorMoveLastItem
        '
        Me.BindingNavigatorMoveLastItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveLastItem.Image = CType(resources.GetObject("BindingNavigatorMoveLastItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveLastItem.Name = "BindingNavigatorMoveLastItem"
        Me.BindingNavigatorMoveLastItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveLastItem.Size = New System.Drawing.Size(24, 31)
        Me.BindingNavigatorMoveLastItem.Text = "Move last"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(6, 34)
        '
        'ScriptToolStripButton
        '
        Me.ScriptToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ScriptToolStripButton.Image = My.Resources.CodeVBasic16x16
        Me.ScriptToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ScriptToolStripButton.Name = "ScriptToolStripButton"
        Me.ScriptToolStripButton.Size = New System.Drawing.Size(24, 31)
        Me.ScriptToolStripButton.Text = "Edit Application Script"
        '
        'ArchiveApplicationToolstripButton
        '
        Me.ArchiveApplicationToolstripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ArchiveApplicationToolstripButton.Image = My.Resources.Archive32x32
        Me.ArchiveApplicationToolstripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ArchiveApplicationToolstripButton.Name = "ArchiveApplicationToolstripButton"
        Me.ArchiveApplicationToolstripButton.Size = New System.Drawing.Size(24, 31)
        Me.ArchiveApplicationToolstripButton.Text = "Archive Application"
        '
        'ApplicationPropertiesToolstripButton
        '
        Me.ApplicationPropertiesToolstripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ApplicationPropertiesToolstripButton.Image = My.Resources.DocumentInfoIcon16
        Me.ApplicationPropertiesToolstripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ApplicationPropertiesToolstripButton.Name = "ApplicationPropertiesToolstripButton"
        Me.ApplicationPropertiesToolstripButton.Size = New System.Drawing.Size(24, 31)
        Me.ApplicationPropertiesToolstripButton.Text = "View Application Files and Security "
        '
        'toolStripSeparator5
        '
        Me.toolStripSeparator5.Name = "toolStripSeparator5"
        Me.toolStripSeparator5.Size = New System.Drawing.Size(6, 34)
        '
        'ReferencesPanelToolStripButton
        '
        Me.ReferencesPanelToolStripButton.CheckOnClick = True
        Me.ReferencesPanelToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ReferencesPanelToolStripButton.Image = My.Resources.WindowSplitVertical16x16
        Me.ReferencesPanelToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ReferencesPanelToolStripButton.Name = "ReferencesPanelToolStripButton"
        Me.ReferencesPanelToolStripButton.Size = New System.Drawing.Size(24, 31)
        Me.ReferencesPanelToolStripButton.Text = "Show Variable References"
        '
        'HelpPanelToolStripButton
        '
        Me.HelpPanelToolStripButton.CheckOnClick = True
        Me.HelpPanelToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.HelpPanelToolStripButton.Image = My.Resources.WindowInfo16x16
        Me.HelpPanelToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.HelpPanelToolStripButton.Name = "HelpPanelToolStripButton"
        Me.HelpPanelToolStripButton.Size = New System.Drawing.Size(24, 31)
        Me.HelpPanelToolStripButton.Text = "Help Window"
        Me.HelpPanelToolStripButton.Visible = False
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 34)
        '
        'AuditLogsStripButton
        '
        Me.AuditLogsStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AuditLogsStripButton.Image = My.Resources.AuditLogs32x32
        Me.AuditLogsStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AuditLogsStripButton.Name = "AuditLogsStripButton"
        Me.AuditLogsStripButton.Size = New System.Drawing.Size(24, 31)
        Me.AuditLogsStripButton.Text = "Logs"
        Me.AuditLogsStripButton.Visible = False
        AddHandler Me.AuditLogsStripButton.Click, AddressOf Me.AuditLogsStripButton_Click
        '
        'AuditLogSeparator
        '
        Me.AuditLogSeparator.Name = "AuditLogSeparator"
        Me.AuditLogSeparator.Size = New System.Drawing.Size(6, 34)
        Me.AuditLogSeparator.Visible = False
        '
        'OpenInQWButton
        '
        Me.OpenInQWButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.OpenInQWButton.Image = CType(resources.GetObject("OpenInQWButton.Image"), System.Drawing.Image)
        Me.OpenInQWButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OpenInQWButton.Name = "OpenInQWButton"
        Me.OpenInQWButton.Size = New System.Drawing.Size(24, 31)
        Me.OpenInQWButton.Text = "Open Application in QW Workstation"
        '
        'HelpToolStripButton
        '
        Me.HelpToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.HelpToolStripButton.Image = CType(resources.GetObject("HelpToolStripButton.Image"), System.Drawing.Image)
        Me.HelpToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.HelpToolStripButton.Name = "HelpToolStripButton"
        Me.HelpToolStripButton.Size = New System.Drawing.Size(24, 31)
        Me.HelpToolStripButton.Text = "He&lp"
        '
        'SupportActionsStripButton
        '
        Me.SupportActionsStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SupportActionsStripButton.Image = My.Resources.preferences
        Me.SupportActionsStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SupportActionsStripButton.Name = "SupportActionsStripButton"
        Me.SupportActionsStripButton.Size = New System.Drawing.Size(24, 31)
        Me.SupportActionsStripButton.Text = "Support Actions"
        Me.SupportActionsStripButton.ToolTipText = "Application Support Actions"
        Me.SupportActionsStripButton.Visible = False
        AddHandler Me.SupportActionsStripButton.Click, AddressOf Me.SupportActionsStripButton_Click
        '
        'PropertiesTabControl
        '
        Me.PropertiesTabControl.Controls.Add(Me.VariableViewTabPage)
        Me.PropertiesTabControl.Controls.Add(Me.GridViewTabPage)
        Me.PropertiesTabControl.Controls.Add(Me.TemplateViewTabPage)
        Me.PropertiesTabControl.Controls.Add(Me.ScriptTabPage)
        Me.PropertiesTabControl.Controls.Add(Me.ChangeLogTabPage)
        Me.PropertiesTabControl.Controls.Add(Me.MessageLogTabPage)
        Me.PropertiesTabControl.Controls.Add(Me.DocumentsTabPage)
        Me.PropertiesTabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropertiesTabControl.EnableCloseButton = False
        Me.PropertiesTabControl.EnableTabReorder = False
        Me.PropertiesTabControl.Location = New System.Drawing.Point(0, 34)
        Me.PropertiesTabControl.Margin = New System.Windows.Forms.Padding(0)
        Me.PropertiesTabControl.Name = "PropertiesTabControl"
        Me.PropertiesTabControl.SelectedIndex = 0
        Me.PropertiesTabControl.Size = New System.Drawing.Size(961, 591)
        GradientRenderStyle1.GradientBegin = System.Drawing.SystemColors.ControlLightLight
        GradientRenderStyle1.GradientEnd = System.Drawing.SystemColors.ControlLight
        Me.PropertiesTabControl.TabHoverStyle = GradientRenderStyle1
        Me.PropertiesTabControl.TabIndex = 5
        GradientRenderStyle2.GradientBegin = System.Drawing.Color.LemonChiffon
        GradientRenderStyle2.GradientEnd = System.Drawing.Color.Gold
        Me.PropertiesTabControl.TabSelectedStyle = GradientRenderStyle2
        GradientRenderStyle3.GradientBegin = System.Drawing.SystemColors.ControlLight
        GradientRenderStyle3.GradientEnd = System.Drawing.SystemColors.ControlLightLight
        Me.PropertiesTabControl.TabStyle = GradientRenderStyle3
        AddHandler Me.PropertiesTabControl.Selected, AddressOf Me.PropertiesTabControl_Selected
        '
        'VariableViewTabPage
        '
        Me.VariableViewTabPage.BackColor = System.Drawing.SystemColors.Control
        Me.VariableViewTabPage.Controls.Add(Me.VariableViewSplitContainer)
        Me.VariableViewTabPage.Location = New System.Drawing.Point(4, 25)
        Me.VariableViewTabPage.Margin = New System.Windows.Forms.Padding(0)
        Me.VariableViewTabPage.Name = "VariableViewTabPage"
        Me.VariableViewTabPage.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.VariableViewTabPage.Size = New System.Drawing.Size(953, 562)
        Me.VariableViewTabPage.TabIndex = 0
        Me.VariableViewTabPage.Text = "Variable View"
        '
        'VariableViewSplitContainer
        '
        Me.VariableViewSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VariableViewSplitContainer.Location = New System.Drawing.Point(0, 6)
        Me.VariableViewSplitContainer.Name = "VariableViewSplitContainer"
        '
        'VariableViewSplitContainer.Panel1
        '
        Me.VariableViewSplitContainer.Panel1.Controls.Add(Me.VariableGridSplitContainer)
        '
        'VariableViewSplitContainer.Panel2
        '
        Me.VariableViewSplitContainer.Panel2.Controls.Add(Me.VariableViewHelpViewer)
        Me.VariableViewSplitContainer.Size = New System.Drawing.Size(953, 556)
        Me.VariableViewSplitContainer.SplitterDistance = 650
        Me.VariableViewSplitContainer.TabIndex = 1
        '
        'VariableGridSplitContainer
        '
        Me.VariableGridSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VariableGridSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.VariableGridSplitContainer.Name = "VariableGridSplitContainer"
        Me.VariableGridSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'VariableGridSplitContainer.Panel1
        '
        Me.VariableGridSplitContainer.Panel1.Controls.Add(Me.VariableDetailsSplitContainer)
        '
        'VariableGridSplitContainer.Panel2
        '
        Me.VariableGridSplitContainer.Panel2.Controls.Add(Me.ReferencesDataGridView)
        Me.VariableGridSplitContainer.Panel2.Controls.Add(Me.Label2)
        Me.VariableGridSplitContainer.Panel2MinSize = 180
        Me.VariableGridSplitContainer.Size = New System.Drawing.Size(650, 556)
        Me.VariableGridSplitContainer.SplitterDistance = 340
        Me.VariableGridSplitContainer.TabIndex = 1
        '
        'VariableDetailsSplitContainer
        '
        Me.VariableDetailsSplitContainer.BackColor = System.Drawing.SystemColors.Control
        Me.VariableDetailsSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VariableDetailsSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.VariableDetailsSplitContainer.Name = "VariableDetailsSplitContainer"
        '
        'VariableDetailsSplitContainer.Panel1
        '
        Me.VariableDetailsSplitContainer.Panel1.Controls.Add(Me.PropViewDataGrid)
        Me.VariableDetailsSplitContainer.Panel1.Padding = New System.Windows.Forms.Padding(3)
        '
        'VariableDetailsSplitContainer.Panel2
        '
        Me.VariableDetailsSplitContainer.Panel2.Controls.Add(Me.VariableViewPropertyGrid)
        Me.VariableDetailsSplitContainer.Panel2.Controls.Add(Me.Label1)
        Me.VariableDetailsSplitContainer.Size = New System.Drawing.Size(650, 340)
        Me.VariableDetailsSplitContainer.SplitterDistance = 321
        Me.VariableDetailsSplitContainer.TabIndex = 3
        '
        'PropViewDataGrid
        '
        Me.PropViewDataGrid.AllowDrop = True
        Me.PropViewDataGrid.AllowMultiRowDrag = True
        Me.PropViewDataGrid.AllowUserToAddRows = False
        Me.PropViewDataGrid.AllowUserToDeleteRows = False
        Me.PropViewDataGrid.AutoGenerateColumns = False
        Me.PropViewDataGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PropViewDataGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.PropViewDataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.PropViewDataGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.VariableNumberColumn, Me.NameColumn, Me.TypeColumn, Me.LengthColumn})
        Me.PropViewDataGrid.ContextMenuStrip = Me.VariablesContextMenuStrip
        Me.PropViewDataGrid.DataSource = Me.VariablesBindingSource
        Me.PropViewDataGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropViewDataGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.PropViewDataGrid.Location = New System.Drawing.Point(3, 3)
        Me.PropViewDataGrid.Name = "PropViewDataGrid"
        Me.PropViewDataGrid.ReadOnly = True
        Me.PropViewDataGrid.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.PropViewDataGrid.RowHeadersVisible = False
        Me.PropViewDataGrid.RowHeadersWidth = 51
        Me.PropViewDataGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.PropViewDataGrid.Size = New System.Drawing.Size(315, 334)
        Me.PropViewDataGrid.TabIndex = 2
        '
        'VariableNumberColumn
        '
        Me.VariableNumberColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.VariableNumberColumn.Frozen = True
        Me.VariableNumberColumn.HeaderText = "V#"
        Me.VariableNumberColumn.MinimumWidth = 27
        Me.VariableNumberColumn.Name = "VariableNumberColumn"
        Me.VariableNumberColumn.ReadOnly = True
        Me.VariableNumberColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.VariableNumberColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.VariableNumberColumn.Width = 27
        '
        'NameColumn
        '
        Me.NameColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.NameColumn.HeaderText = "Name"
        Me.NameColumn.MinimumWidth = 6
        Me.NameColumn.Name = "NameColumn"
        Me.NameColumn.ReadOnly = True
        Me.NameColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'TypeColumn
        '
        Me.TypeColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.TypeColumn.HeaderText = "Type"
        Me.TypeColumn.MinimumWidth = 120
        Me.TypeColumn.Name = "TypeColumn"
        Me.TypeColumn.ReadOnly = True
        Me.TypeColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.TypeColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.TypeColumn.Width = 120
        '
        'LengthColumn
        '
        Me.LengthColumn.HeaderText = "Length"
        Me.LengthColumn.MinimumWidth = 6
        Me.LengthColumn.Name = "LengthColumn"
        Me.LengthColumn.ReadOnly = True
        Me.LengthColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.LengthColumn.Visible = False
        Me.LengthColumn.Width = 46
        '
        'VariableViewPropertyGrid
        '
        Me.VariableViewPropertyGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VariableViewPropertyGrid.HelpVisible = False
        Me.VariableViewPropertyGrid.LineColor = System.Drawing.SystemColors.ControlDark
        Me.VariableViewPropertyGrid.Location = New System.Drawing.Point(0, 23)
        Me.VariableViewPropertyGrid.Name = "VariableViewPropertyGrid"
        Me.VariableViewPropertyGrid.PropertySort = System.Windows.Forms.PropertySort.NoSort
        Me.VariableViewPropertyGrid.Size = New System.Drawing.Size(325, 317)
        Me.VariableViewPropertyGrid.TabIndex = 5
        Me.VariableViewPropertyGrid.ToolbarVisible = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(325, 23)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Variable Details"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ReferencesDataGridView
        '
        Me.ReferencesDataGridView.AllowUserToAddRows = False
        Me.ReferencesDataGridView.AllowUserToDeleteRows = False
        Me.ReferencesDataGridView.AutoGenerateColumns = False
        Me.ReferencesDataGridView.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ReferencesDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ReferencesDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DependencyTypeColumn, Me.DependencyTypeNameColumn, Me.DependencyPropertyNameColumn, Me.DependencyPropertyValueColumn})
        Me.ReferencesDataGridView.DataSource = Me.ReferencesBindingSource
        Me.ReferencesDataGridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReferencesDataGridView.Location = New System.Drawing.Point(0, 23)
        Me.ReferencesDataGridView.Name = "ReferencesDataGridView"
        Me.ReferencesDataGridView.ReadOnly = True
        Me.ReferencesDataGridView.RowHeadersWidth = 51
        Me.ReferencesDataGridView.Size = New System.Drawing.Size(650, 189)
        Me.ReferencesDataGridView.TabIndex = 3
        '
        'DependencyTypeColumn
        '
        Me.DependencyTypeColumn.DataPropertyName = "ObjectType"
        Me.DependencyTypeColumn.HeaderText = "Type"
        Me.DependencyTypeColumn.MinimumWidth = 6
        Me.DependencyTypeColumn.Name = "DependencyTypeColumn"
        Me.DependencyTypeColumn.ReadOnly = True
        Me.DependencyTypeColumn.Width = 125
        '
        'DependencyTypeNameColumn
        '
        Me.DependencyTypeNameColumn.DataPropertyName = "ObjectTypeName"
        Me.DependencyTypeNameColumn.HeaderText = "Type Name"
        Me.DependencyTypeNameColumn.MinimumWidth = 6
        Me.DependencyTypeNameColumn.Name = "DependencyTypeNameColumn"
        Me.DependencyTypeNameColumn.ReadOnly = True
        Me.DependencyTypeNameColumn.Width = 125
        '
        'DependencyPropertyNameColumn
        '
        Me.DependencyPropertyNameColumn.DataPropertyName = "PropertyName"
        Me.DependencyPropertyNameColumn.HeaderText = "Property Name"
        Me.DependencyPropertyNameColumn.MinimumWidth = 6
        Me.DependencyPropertyNameColumn.Name = "DependencyPropertyNameColumn"
        Me.DependencyPropertyNameColumn.ReadOnly = True
        Me.DependencyPropertyNameColumn.Width = 125
        '
        'DependencyPropertyValueColumn
        '
        Me.DependencyPropertyValueColumn.DataPropertyName = "PropertyValue"
        Me.DependencyPropertyValueColumn.HeaderText = "Property Value"
        Me.DependencyPropertyValueColumn.MinimumWidth = 6
        Me.DependencyPropertyValueColumn.Name = "DependencyPropertyValueColumn"
        Me.DependencyPropertyValueColumn.ReadOnly = True
        Me.DependencyPropertyValueColumn.Width = 125
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(650, 23)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Variable References"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'VariableViewHelpViewer
        '
        Me.VariableViewHelpViewer.Caption = "Variable Help"
        Me.VariableViewHelpViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VariableViewHelpViewer.Location = New System.Drawing.Point(0, 0)
        Me.VariableViewHelpViewer.Margin = New System.Windows.Forms.Padding(4)
        Me.VariableViewHelpViewer.Name = "VariableViewHelpViewer"
        Me.VariableViewHelpViewer.NavigateUrl = New System.Uri("about:blank", System.UriKind.Absolute)
        Me.VariableViewHelpViewer.Size = New System.Drawing.Size(299, 556)
        Me.VariableViewHelpViewer.TabIndex = 0
        '
        'GridViewTabPage
        '
        Me.GridViewTabPage.BackColor = System.Drawing.SystemColors.Control
        Me.GridViewTabPage.Controls.Add(Me.GridViewSplitContainer)
        Me.GridViewTabPage.Location = New System.Drawing.Point(4, 25)
        Me.GridViewTabPage.Margin = New System.Windows.Forms.Padding(0)
        Me.GridViewTabPage.Name = "GridViewTabPage"
        Me.GridViewTabPage.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.GridViewTabPage.Size = New System.Drawing.Size(953, 562)
        Me.GridViewTabPage.TabIndex = 1
        Me.GridViewTabPage.Text = "Grid View"
        '
        'GridViewSplitContainer
        '
        Me.GridViewSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridViewSplitContainer.Location = New System.Drawing.Point(0, 6)
        Me.GridViewSplitContainer.Name = "GridViewSplitContainer"
        '
        'GridViewSplitContainer.Panel1
        '
        Me.GridViewSplitContainer.Panel1.Controls.Add(Me.GridViewDataGrid)
        '
        'GridViewSplitContainer.Panel2
        '
        Me.GridViewSplitContainer.Panel2.Controls.Add(Me.GridViewHelpViewer)
        Me.GridViewSplitContainer.Size = New System.Drawing.Size(953, 556)
        Me.GridViewSplitContainer.SplitterDistance = 524
        Me.GridViewSplitContainer.TabIndex = 1
        '
        'GridViewDataGrid
        '
        Me.GridViewDataGrid.AllowUserToAddRows = False
        Me.GridViewDataGrid.AllowUserToDeleteRows = False
        Me.GridViewDataGrid.AllowUserToResizeRows = False
        Me.GridViewDataGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.GridViewDataGrid.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.GridViewDataGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.GridViewDataGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.GridViewDataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridViewDataGrid.ContextMenuStrip = Me.VariablesContextMenuStrip
        Me.GridViewDataGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridViewDataGrid.Location = New System.Drawing.Point(0, 0)
        Me.GridViewDataGrid.Name = "GridViewDataGrid"
        Me.GridViewDataGrid.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.GridViewDataGrid.RowHeadersVisible = False
        Me.GridViewDataGrid.RowHeadersWidth = 51
        Me.GridViewDataGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.GridViewDataGrid.Size = New System.Drawing.Size(524, 556)
        Me.GridViewDataGrid.TabIndex = 0
        '
        'GridViewHelpViewer
        '
        Me.GridViewHelpViewer.Caption = "Variable Help"
        Me.GridViewHelpViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridViewHelpViewer.Location = New System.Drawing.Point(0, 0)
        Me.GridViewHelpViewer.Margin = New System.Windows.Forms.Padding(4)
        Me.GridViewHelpViewer.Name = "GridViewHelpViewer"
        Me.GridViewHelpViewer.NavigateUrl = New System.Uri("about:blank", System.UriKind.Absolute)
        Me.GridViewHelpViewer.Size = New System.Drawing.Size(425, 556)
        Me.GridViewHelpViewer.TabIndex = 0
        '
        'TemplateViewTabPage
        '
        Me.TemplateViewTabPage.BackColor = System.Drawing.SystemColors.Control
        Me.TemplateViewTabPage.Controls.Add(Me.TemplateViewSplitContainer)
        Me.TemplateViewTabPage.Location = New System.Drawing.Point(4, 25)
        Me.TemplateViewTabPage.Margin = New System.Windows.Forms.Padding(0)
        Me.TemplateViewTabPage.Name = "TemplateViewTabPage"
        Me.TemplateViewTabPage.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.TemplateViewTabPage.Size = New System.Drawing.Size(953, 562)
        Me.TemplateViewTabPage.TabIndex = 2
        Me.TemplateViewTabPage.Text = "Settings"
        '
        'TemplateViewSplitContainer
        '
        Me.TemplateViewSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TemplateViewSplitContainer.Location = New System.Drawing.Point(0, 6)
        Me.TemplateViewSplitContainer.Name = "TemplateViewSplitContainer"
        '
        'TemplateViewSplitContainer.Panel1
        '
        Me.TemplateViewSplitContainer.Panel1.Controls.Add(Me.TemplateViewPropertyGrid)
        '
        'TemplateViewSplitContainer.Panel2
        '
        Me.TemplateViewSplitContainer.Panel2.Controls.Add(Me.TemplateViewHelpViewer)
        Me.TemplateViewSplitContainer.Size = New System.Drawing.Size(953, 556)
        Me.TemplateViewSplitContainer.SplitterDistance = 560
        Me.TemplateViewSplitContainer.TabIndex = 1
        '
        'TemplateViewPropertyGrid
        '
        Me.TemplateViewPropertyGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TemplateViewPropertyGrid.HelpVisible = False
        Me.TemplateViewPropertyGrid.LineColor = System.Drawing.SystemColors.ControlDark
        Me.TemplateViewPropertyGrid.Location = New System.Drawing.Point(0, 0)
        Me.TemplateViewPropertyGrid.Name = "TemplateViewPropertyGrid"
        Me.TemplateViewPropertyGrid.PropertySort = System.Windows.Forms.PropertySort.Categorized
        Me.TemplateViewPropertyGrid.Size = New System.Drawing.Size(560, 556)
        Me.TemplateViewPropertyGrid.TabIndex = 0
        Me.TemplateViewPropertyGrid.ToolbarVisible = False
        '
        'TemplateViewHelpViewer
        '
        Me.TemplateViewHelpViewer.Caption = "Template Help"
        Me.TemplateViewHelpViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TemplateViewHelpViewer.Location = New System.Drawing.Point(0, 0)
        Me.TemplateViewHelpViewer.Margin = New System.Windows.Forms.Padding(4)
        Me.TemplateViewHelpViewer.Name = "TemplateViewHelpViewer"
        Me.TemplateViewHelpViewer.NavigateUrl = New System.Uri("about:blank", System.UriKind.Absolute)
        Me.TemplateViewHelpViewer.Size = New System.Drawing.Size(389, 556)
        Me.TemplateViewHelpViewer.TabIndex = 0
        '
        'ScriptTabPage
        '
        Me.ScriptTabPage.BackColor = System.Drawing.SystemColors.Control
        Me.ScriptTabPage.Controls.Add(Me.ScriptEditor1)
        Me.ScriptTabPage.Location = New System.Drawing.Point(4, 25)
        Me.ScriptTabPage.Margin = New System.Windows.Forms.Padding(0)
        Me.ScriptTabPage.Name = "ScriptTabPage"
        Me.ScriptTabPage.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.ScriptTabPage.Size = New System.Drawing.Size(953, 562)
        Me.ScriptTabPage.TabIndex = 3
        Me.ScriptTabPage.Text = "Script"
        '
        'ScriptEditor1
        '
        Me.ScriptEditor1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScriptEditor1.EditCurrentApplicationScriptOnly = False
        Me.ScriptEditor1.Location = New System.Drawing.Point(0, 6)
        Me.ScriptEditor1.Name = "ScriptEditor1"
        ScriptViewModel1.FileName = ""
        ScriptViewModel1.IsDeleted = False
        ScriptViewModel1.Script = ""
        ScriptViewModel1.ScriptReferencesUpdated = False
        Me.ScriptEditor1.ScriptModel = ScriptViewModel1
        Me.ScriptEditor1.Size = New System.Drawing.Size(953, 556)
        Me.ScriptEditor1.TabIndex = 0
        '
        'ChangeLogTabPage
        '
        Me.ChangeLogTabPage.BackColor = System.Drawing.SystemColors.Control
        Me.ChangeLogTabPage.Controls.Add(Me.ChangeLogDataGridView)
        Me.ChangeLogTabPage.Location = New System.Drawing.Point(4, 25)
        Me.ChangeLogTabPage.Margin = New System.Windows.Forms.Padding(0)
        Me.ChangeLogTabPage.Name = "ChangeLogTabPage"
        Me.ChangeLogTabPage.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.ChangeLogTabPage.Size = New System.Drawing.Size(953, 562)
        Me.ChangeLogTabPage.TabIndex = 4
        Me.ChangeLogTabPage.Text = "Change Log"
        '
        'ChangeLogDataGridView
        '
        Me.ChangeLogDataGridView.AllowUserToAddRows = False
        Me.ChangeLogDataGridView.AllowUserToDeleteRows = False
        Me.ChangeLogDataGridView.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ChangeLogDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ChangeLogDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ChangeLogTimeStamp, Me.ChangeLogUserName, Me.ChangeLogViewName, Me.ChangeLogVersion, Me.ChangeLogChangeType, Me.ChangeLogSourceType, Me.ChangeLogCategory, Me.ChangeLogPropName, Me.ChangeLogOldValue, Me.ChangeLogNewValue})
        Me.ChangeLogDataGridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChangeLogDataGridView.Location = New System.Drawing.Point(0, 6)
        Me.ChangeLogDataGridView.Name = "ChangeLogDataGridView"
        Me.ChangeLogDataGridView.ReadOnly = True
        Me.ChangeLogDataGridView.RowHeadersWidth = 51
        Me.ChangeLogDataGridView.Size = New System.Drawing.Size(953, 556)
        Me.ChangeLogDataGridView.TabIndex = 0
        '
        'ChangeLogTimeStamp
        '
        Me.ChangeLogTimeStamp.HeaderText = "Time Stamp"
        Me.ChangeLogTimeStamp.MinimumWidth = 6
        Me.ChangeLogTimeStamp.Name = "ChangeLogTimeStamp"
        Me.ChangeLogTimeStamp.ReadOnly = True
        Me.ChangeLogTimeStamp.Width = 125
        '
        'ChangeLogUserName
        '
        Me.ChangeLogUserName.HeaderText = "User"
        Me.ChangeLogUserName.MinimumWidth = 6
        Me.ChangeLogUserName.Name = "ChangeLogUserName"
        Me.ChangeLogUserName.ReadOnly = True
        Me.ChangeLogUserName.Width = 125
        '
        'ChangeLogViewName
        '
        Me.ChangeLogViewName.HeaderText = "View"
        Me.ChangeLogViewName.MinimumWidth = 6
        Me.ChangeLogViewName.Name = "ChangeLogViewName"
        Me.ChangeLogViewName.ReadOnly = True
        Me.ChangeLogViewName.Width = 125
        '
        'ChangeLogVersion
        '
        Me.ChangeLogVersion.HeaderText = "Version"
        Me.ChangeLogVersion.MinimumWidth = 6
        Me.ChangeLogVersion.Name = "ChangeLogVersion"
        Me.ChangeLogVersion.ReadOnly = True
        Me.ChangeLogVersion.Width = 125
        '
        'ChangeLogChangeType
        '
        Me.ChangeLogChangeType.HeaderText = "Change Type"
        Me.ChangeLogChangeType.MinimumWidth = 6
        Me.ChangeLogChangeType.Name = "ChangeLogChangeType"
        Me.ChangeLogChangeType.ReadOnly = True
        Me.ChangeLogChangeType.Width = 125
        '
        'ChangeLogSourceType
        '
        Me.ChangeLogSourceType.HeaderText = "Source Type"
        Me.ChangeLogSourceType.MinimumWidth = 6
        Me.ChangeLogSourceType.Name = "ChangeLogSourceType"
        Me.ChangeLogSourceType.ReadOnly = True
        Me.ChangeLogSourceType.Width = 125
        '
        'ChangeLogCategory
        '
        Me.ChangeLogCategory.HeaderText = "Variable Name"
        Me.ChangeLogCategory.MinimumWidth = 6
        Me.ChangeLogCategory.Name = "ChangeLogCategory"
        Me.ChangeLogCategory.ReadOnly = True
        Me.ChangeLogCategory.Width = 125
        '
        'ChangeLogPropName
        '
        Me.ChangeLogPropName.HeaderText = "Name"
        Me.ChangeLogPropName.MinimumWidth = 6
        Me.ChangeLogPropName.Name = "ChangeLogPropName"
        Me.ChangeLogPropName.ReadOnly = True
        Me.ChangeLogPropName.Width = 125
        '
        'ChangeLogOldValue
        '
        Me.ChangeLogOldValue.HeaderText = "Old Value"
        Me.ChangeLogOldValue.MinimumWidth = 6
        Me.ChangeLogOldValue.Name = "ChangeLogOldValue"
        Me.ChangeLogOldValue.ReadOnly = True
        Me.ChangeLogOldValue.Width = 125
        '
        'ChangeLogNewValue
        '
        Me.ChangeLogNewValue.HeaderText = "New Value"
        Me.ChangeLogNewValue.MinimumWidth = 6
        Me.ChangeLogNewValue.Name = "ChangeLogNewValue"
        Me.ChangeLogNewValue.ReadOnly = True
        Me.ChangeLogNewValue.Width = 125
        '
        'MessageLogTabPage
        '
        Me.MessageLogTabPage.BackColor = System.Drawing.SystemColors.Control
        Me.MessageLogTabPage.Controls.Add(Me.TextFileEditor1)
        Me.MessageLogTabPage.Location = New System.Drawing.Point(4, 25)
        Me.MessageLogTabPage.Margin = New System.Windows.Forms.Padding(0)
        Me.MessageLogTabPage.Name = "MessageLogTabPage"
        Me.MessageLogTabPage.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.MessageLogTabPage.Size = New System.Drawing.Size(953, 562)
        Me.MessageLogTabPage.TabIndex = 5
        Me.MessageLogTabPage.Text = "Message Log"
        '
        'TextFileEditor1
        '
        Me.TextFileEditor1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextFileEditor1.FileName = Nothing
        Me.TextFileEditor1.Location = New System.Drawing.Point(0, 6)
        Me.TextFileEditor1.MenuStripVisible = False
        Me.TextFileEditor1.Name = "TextFileEditor1"
        Me.TextFileEditor1.NewClearsText = True
        Me.TextFileEditor1.Size = New System.Drawing.Size(953, 556)
        Me.TextFileEditor1.StatusStripVisible = False
        Me.TextFileEditor1.TabIndex = 0
        '
        'DocumentsTabPage
        '
        Me.DocumentsTabPage.Controls.Add(Me.ApplicationDocumentsView)
        Me.DocumentsTabPage.Location = New System.Drawing.Point(4, 25)
        Me.DocumentsTabPage.Margin = New System.Windows.Forms.Padding(0)
        Me.DocumentsTabPage.Name = "DocumentsTabPage"
        Me.DocumentsTabPage.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.DocumentsTabPage.Size = New System.Drawing.Size(953, 562)
        Me.DocumentsTabPage.TabIndex = 6
        Me.DocumentsTabPage.Text = "Report Documents"
        Me.DocumentsTabPage.UseVisualStyleBackColor = True
        '
        'ApplicationDocumentsView
        '
        Me.ApplicationDocumentsView.ApplicationFileName = Nothing
        Me.ApplicationDocumentsView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ApplicationDocumentsView.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ApplicationDocumentsView.Location = New System.Drawing.Point(0, 6)
        Me.ApplicationDocumentsView.Name = "ApplicationDocumentsView"
        Me.ApplicationDocumentsView.ShowActionToolbar = True
        Me.ApplicationDocumentsView.Size = New System.Drawing.Size(953, 556)
        Me.ApplicationDocumentsView.TabIndex = 0
        '
        'CompositeApplicationEditor
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.PropertiesTabControl)
        Me.Controls.Add(Me.VariablesBindingNavigator)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "CompositeApplicationEditor"
        Me.Size = New System.Drawing.Size(961, 625)
        Me.VariablesContextMenuStrip.ResumeLayout(False)
        CType(Me.VariablesBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReferencesBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VariablesBindingNavigator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.VariablesBindingNavigator.ResumeLayout(False)
        Me.VariablesBindingNavigator.PerformLayout()
        Me.PropertiesTabControl.ResumeLayout(False)
        Me.VariableViewTabPage.ResumeLayout(False)
        Me.VariableViewSplitContainer.Panel1.ResumeLayout(False)
        Me.VariableViewSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.VariableViewSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.VariableViewSplitContainer.ResumeLayout(False)
        Me.VariableGridSplitContainer.Panel1.ResumeLayout(False)
        Me.VariableGridSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.VariableGridSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.VariableGridSplitContainer.ResumeLayout(False)
        Me.VariableDetailsSplitContainer.Panel1.ResumeLayout(False)
        Me.VariableDetailsSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.VariableDetailsSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.VariableDetailsSplitContainer.ResumeLayout(False)
        CType(Me.PropViewDataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReferencesDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GridViewTabPage.ResumeLayout(False)
        Me.GridViewSplitContainer.Panel1.ResumeLayout(False)
        Me.GridViewSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.GridViewSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GridViewSplitContainer.ResumeLayout(False)
        CType(Me.GridViewDataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TemplateViewTabPage.ResumeLayout(False)
        Me.TemplateViewSplitContainer.Panel1.ResumeLayout(False)
        Me.TemplateViewSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.TemplateViewSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TemplateViewSplitContainer.ResumeLayout(False)
        Me.ScriptTabPage.ResumeLayout(False)
        Me.ChangeLogTabPage.ResumeLayout(False)
        CType(Me.ChangeLogDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MessageLogTabPage.ResumeLayout(False)
        Me.DocumentsTabPage.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents VariablesContextMenuStrip As ContextMenuStrip
    Friend WithEvents AddNewVariableToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents InsertVariableToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents InsertVariableAfterToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ImportVariablesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ExportVariablesToToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents DuplicateVariableToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CopyVariableToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PasteVariableToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PasteVariableAfterToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteVariableToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
    Friend WithEvents CopyDataToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PasteDataToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As ToolStripSeparator
    Friend WithEvents ReplaceDataToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents FillDataToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SelectAllDataToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As ToolStripSeparator
    Friend WithEvents RevertCellDataToolStripMenuItem As ToolStripMenuItem

    Friend WithEvents SaveBackgroundWorker As System.ComponentModel.BackgroundWorker


    Friend WithEvents VariablesBindingSource As System.Windows.Forms.BindingSource

    ''' <summary>
    ''' Used to track references within other objects
    ''' </summary>
    Friend WithEvents ReferencesBindingSource As System.Windows.Forms.BindingSource

    Friend WithEvents VariablesBindingNavigator As System.Windows.Forms.BindingNavigator
    Friend WithEvents BindingNavigatorCountItem As System.Windows.Forms.ToolStripLabel
    Friend WithEvents BindingNavigatorAddNewItem As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents AddNewNumericVariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddNewCalculatedVariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddNewRangeVariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddNewTextVariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddNewPopupVariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddNewLookupVariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddNewAverageVariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BindingNavigatorSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FilterToolstripTextBox As SearchToolStripTextBox
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CopyToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PasteToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorDeleteItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents UndoToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveFirstItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMovePreviousItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorPositionItem As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents BindingNavigatorSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveNextItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMoveLastItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ScriptToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ArchiveApplicationToolstripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ApplicationPropertiesToolstripButton As System.Windows.Forms.ToolStripButton
    Private WithEvents toolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents ReferencesPanelToolStripButton As System.Windows.Forms.ToolStripButton
    Private WithEvents HelpPanelToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents AuditLogsStripButton As ToolStripButton
    Private WithEvents AuditLogSeparator As ToolStripSeparator
    Friend WithEvents OpenInQWButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents HelpToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SupportActionsStripButton As ToolStripButton
    Private WithEvents PropertiesTabControl As TabControlEx
    Private WithEvents VariableViewTabPage As System.Windows.Forms.TabPage
    Private WithEvents VariableViewSplitContainer As System.Windows.Forms.SplitContainer
    Private WithEvents VariableGridSplitContainer As System.Windows.Forms.SplitContainer
    Private WithEvents VariableDetailsSplitContainer As System.Windows.Forms.SplitContainer
    Private WithEvents PropViewDataGrid As DataGridViewEx
    Private WithEvents VariableNumberColumn As DataGridViewTextBoxColumn
    Private WithEvents NameColumn As DataGridViewTextBoxColumn
    Private WithEvents TypeColumn As DataGridViewTextBoxColumn
    Private WithEvents LengthColumn As DataGridViewTextBoxColumn
    Private WithEvents VariableViewPropertyGrid As PropertyGridEx
    Private WithEvents Label1 As Label
    Private WithEvents ReferencesDataGridView As DataGridView
    Private WithEvents DependencyTypeColumn As DataGridViewTextBoxColumn
    Private WithEvents DependencyTypeNameColumn As DataGridViewTextBoxColumn
    Private WithEvents DependencyPropertyNameColumn As DataGridViewTextBoxColumn
    Private WithEvents DependencyPropertyValueColumn As DataGridViewTextBoxColumn
    Private WithEvents Label2 As Label
    Private WithEvents VariableViewHelpViewer As HelpViewer
    Private WithEvents GridViewTabPage As System.Windows.Forms.TabPage
    Private WithEvents GridViewSplitContainer As System.Windows.Forms.SplitContainer
    Private WithEvents GridViewDataGrid As System.Windows.Forms.DataGridView
    Private WithEvents GridViewHelpViewer As HelpViewer
    Private WithEvents TemplateViewTabPage As System.Windows.Forms.TabPage
    Private WithEvents TemplateViewSplitContainer As System.Windows.Forms.SplitContainer
    Private WithEvents TemplateViewPropertyGrid As PropertyGridEx
    Private WithEvents TemplateViewHelpViewer As HelpViewer
    Private WithEvents ScriptTabPage As System.Windows.Forms.TabPage
    Private WithEvents ScriptEditor1 As ScriptEditor
    Private WithEvents ChangeLogTabPage As System.Windows.Forms.TabPage
    Private WithEvents ChangeLogDataGridView As System.Windows.Forms.DataGridView
    Private WithEvents ChangeLogTimeStamp As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ChangeLogUserName As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ChangeLogViewName As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ChangeLogVersion As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ChangeLogChangeType As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ChangeLogSourceType As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ChangeLogCategory As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ChangeLogPropName As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ChangeLogOldValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ChangeLogNewValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents MessageLogTabPage As System.Windows.Forms.TabPage
    Private WithEvents TextFileEditor1 As TextFileEditor
    Private WithEvents DocumentsTabPage As TabPage
    Private WithEvents ApplicationDocumentsView As PELTENOR.DocComposer.UI.ApplicationDocumentsView
End Class
