Imports Lorvilor.QualityWindow.Models.Constants

Partial Public Class CompositeApplicationEditor
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' The variable properties that only some variable types use; all others apply to every type.
    ''' </summary>
    Private Shared ReadOnly PropertyTypes As New Dictionary(Of String, FieldType()) From {
        {"Calculation", {FieldType.Calculated}},
        {"AverageCount", {FieldType.Average}},
        {"LookupField", {FieldType.Lookup}},
        {"RangeField", {FieldType.Range}},
        {"PopupFile", {FieldType.Popup, FieldType.Lookup}},
        {"KeyID", {FieldType.Popup, FieldType.Lookup}},
        {"CompanionDataField", {FieldType.Popup, FieldType.Lookup}}}

    ''' <summary>
    ''' The application shown: its variables in the variable and grid views, its settings in the
    ''' template view, its logs in the log tabs.
    ''' </summary>
    Public Property ViewModel As ApplicationViewModel
        Get
            Return _ViewModel
        End Get
        Set(value As ApplicationViewModel)
            If _ViewModel IsNot Nothing Then RemoveHandler _ViewModel.OpenComplete, AddressOf OnViewModelOpenComplete
            _ViewModel = value
            VariablesBindingSource.DataSource = value?.Fields
            TemplateViewPropertyGrid.SelectedObject = value
            If value Is Nothing Then Return
            If _TemplateViewPropertyGridHelper Is Nothing Then _TemplateViewPropertyGridHelper = New PropertyGridHelper(TemplateViewPropertyGrid)
            AddHandler value.OpenComplete, AddressOf OnViewModelOpenComplete
            GridViewDataGrid.DataSource = VariablesBindingSource
            OnViewModelOpenComplete(value, EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' The grid view's columns exist only once it is bound, so their set-up follows each binding.
    ''' </summary>
    Private Sub GridViewDataGrid_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles GridViewDataGrid.DataBindingComplete
        ' Found by its property: Mono names generated columns by display name, .NET by property name.
        _GridViewVariableNumberColumn = GridViewDataGrid.Columns.Cast(Of DataGridViewColumn).FirstOrDefault(Function(c) c.DataPropertyName = "VariableNumber")
        If _ViewModel Is Nothing OrElse _GridViewVariableNumberColumn Is Nothing Then Return
        For rowIndex = 0 To GridViewDataGrid.RowCount - 1
            UpdateCellReadOnly(rowIndex)
        Next
        UpdateGridViewCellStyles()
    End Sub

    ''' <summary>
    ''' Makes the grid view cells of properties that the row's variable type does not use read-only.
    ''' </summary>
    Private Sub UpdateCellReadOnly(rowIndex As Integer)
        If rowIndex < 0 OrElse rowIndex >= GridViewDataGrid.RowCount Then Return
        Dim field = TryCast(GridViewDataGrid.Rows(rowIndex).DataBoundItem, FieldViewModel)
        If field Is Nothing Then Return
        For Each column As DataGridViewColumn In GridViewDataGrid.Columns
            Dim types As FieldType() = Nothing
            Dim applies = Not PropertyTypes.TryGetValue(column.DataPropertyName, types) OrElse types.Contains(field.Type)
            GridViewDataGrid(column.Index, rowIndex).ReadOnly = column.ReadOnly OrElse Not applies
        Next
    End Sub

    Public ReadOnly Property HelpPaneVisible As Boolean
        Get
            Return _HelpPaneVisible
        End Get
    End Property

    ''' <summary>
    ''' Shows or hides the help panel of the variable, grid and template views.
    ''' </summary>
    Public Sub ShowHideHelpPane(visible As Boolean)
        _HelpPaneVisible = visible
        VariableViewSplitContainer.Panel2Collapsed = Not visible
        GridViewSplitContainer.Panel2Collapsed = Not visible
        TemplateViewSplitContainer.Panel2Collapsed = Not visible
    End Sub

    ''' <summary>
    ''' Shows or hides the panel of the current variable's references.
    ''' </summary>
    Public Sub ShowHideReferencesPane(visible As Boolean)
        ReferencesPanelToolStripButton.Checked = visible
        VariableGridSplitContainer.Panel2Collapsed = Not visible
    End Sub

    ''' <summary>
    ''' Fills the change log tab from the application's change log: one tab-separated line per change.
    ''' </summary>
    Private Sub LoadChangeLog()
        ChangeLogDataGridView.Rows.Clear()
        If _ViewModel Is Nothing Then Return
        For Each line In _ViewModel.GetChangeLogData().Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            ChangeLogDataGridView.Rows.Add(line.Split(ControlChars.Tab).Take(ChangeLogDataGridView.ColumnCount).ToArray())
        Next
    End Sub

    Private Sub DeleteVariableHandler(sender As Object, e As EventArgs) Handles BindingNavigatorDeleteItem.Click, DeleteVariableToolStripMenuItem.Click
        ' The list renumbers and resets itself during a removal, so the grids hear of it once, afterwards.
        Dim fields = ViewModel.SelectedFields.Distinct().ToList()
        VariablesBindingSource.RaiseListChangedEvents = False
        For Each field In fields
            ViewModel.RemoveField(field)
        Next
        VariablesBindingSource.RaiseListChangedEvents = True
        VariablesBindingSource.ResetBindings(False)
    End Sub

    Private Sub UndoToolStripButton_Click(sender As Object, e As EventArgs) Handles UndoToolStripButton.Click
        If ViewModel.UndoEngine.CanUndo Then ViewModel.UndoEngine.Undo()
        VariableViewPropertyGrid.Refresh()
        GridViewDataGrid.Refresh()
    End Sub

    ''' <summary>
    ''' Puts back the last recorded value of each selected grid view cell.
    ''' </summary>
    Private Sub RevertCellDataToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RevertCellDataToolStripMenuItem.Click
        For Each cell As DataGridViewCell In GridViewDataGrid.SelectedCells
            ViewModel.UndoEngine.Undo(cell.OwningRow.DataBoundItem, cell.OwningColumn.DataPropertyName)
        Next
        UpdateGridViewCellStyles()
        GridViewDataGrid.Refresh()
    End Sub

    ''' <summary>
    ''' Sets every selected, editable grid view cell to the value the user types.
    ''' </summary>
    Private Sub FillDataToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FillDataToolStripMenuItem.Click
        Dim value = InputBox("Fill the selected cells with:", FillDataToolStripMenuItem.Text.TrimEnd("."c), Convert.ToString(GridViewDataGrid.CurrentCell?.Value))
        If value = "" Then Return
        For Each cell As DataGridViewCell In GridViewDataGrid.SelectedCells
            If Not cell.ReadOnly Then cell.Value = cell.ParseFormattedValue(value, cell.InheritedStyle, Nothing, Nothing)
        Next
        UpdateGridViewCellStyles()
    End Sub

    Private Sub ReplaceDataToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReplaceDataToolStripMenuItem.Click
        Dim cell = GridViewDataGrid.CurrentCell
        Using dlg As New FindReplaceDialog With {.ViewModel = ViewModel, .FindValue = Convert.ToString(cell.Value), .FindProperty = cell.OwningColumn.DataPropertyName}
            If dlg.ShowDialog(Me) = DialogResult.OK Then UpdateGridViewCellStyles() : GridViewDataGrid.Refresh()
        End Using
    End Sub

    Private Sub SelectAllDataToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectAllDataToolStripMenuItem.Click
        GridViewDataGrid.SelectAll()
    End Sub

    ''' <summary>
    ''' A disabled grid view cell shows no value, except in the columns that always show theirs.
    ''' </summary>
    Private Sub GridViewDataGrid_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles GridViewDataGrid.CellFormatting
        If e.RowIndex >= 0 AndAlso GridViewDataGrid(e.ColumnIndex, e.RowIndex).ReadOnly AndAlso Not IsAlwaysVisibleWhenDisabledColumn(e.ColumnIndex) Then
            e.Value = Nothing
            e.FormattingApplied = True
        End If
    End Sub

    Private Sub GridViewDataGrid_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles GridViewDataGrid.DataError
        e.ThrowException = False
    End Sub

    Private Sub ReferencesPanelToolStripButton_CheckedChanged(sender As Object, e As EventArgs) Handles ReferencesPanelToolStripButton.CheckedChanged
        ShowHideReferencesPane(ReferencesPanelToolStripButton.Checked)
    End Sub

    Private Sub SaveBackgroundWorker_DoWork(sender As Object, e As ComponentModel.DoWorkEventArgs) Handles SaveBackgroundWorker.DoWork
        CType(e.Argument, ApplicationViewModel).Save(True)
    End Sub

    Private Sub VariableViewPropertyGrid_SelectedGridItemChanged(sender As Object, e As SelectedGridItemChangedEventArgs) Handles VariableViewPropertyGrid.SelectedGridItemChanged
        VariableViewPropertyGrid.SelectAll()
        If HelpPaneVisible Then NavigateVariableViewHelp()
    End Sub

    ''' <summary>
    ''' The first two variables (date and time) cannot be deleted.
    ''' </summary>
    Private Sub VariablesBindingSource_PositionChanged(sender As Object, e As EventArgs) Handles VariablesBindingSource.PositionChanged
        BindingNavigatorDeleteItem.Enabled = VariablesBindingSource.Position > 1
    End Sub

End Class
