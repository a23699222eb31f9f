Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports QW.Logging

Partial Public Class CompositeApplicationEditor
    Inherits UserControl

#Region " Menu / Button Event Handlers "

    ''' <summary>
    ''' Handles the DuplicateVariableToolStripMenuItem.Click event.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub DuplicateVariableToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DuplicateVariableToolStripMenuItem.Click
        Dim firstIndex As Integer = VariablesBindingSource.Position
        ' SelectedRows comes back in selection order, not grid order, so the list is sorted by
        ' Index to keep clones next to their originals and in order.
        Dim selectedFields As List(Of FieldViewModel) = (From r As DataGridViewRow In PropViewDataGrid.SelectedRows
                                                     Let t = CType(r.DataBoundItem, FieldViewModel)
                                                     Select t
                                                     Order By t.Index).ToList
        VariablesBindingSource.SuspendBinding()
        ' Insert cloned variables for each selected variables in the message template.
        For Each F As FieldViewModel In selectedFields
            ' IndexOf is looked up again for every clone because each insert shifts the rows after
            ' it. With originals at 2 and 4, the first clone goes to 3, the second original moves
            ' to 5 and its clone goes to 6.
            If F Is selectedFields(0) Then firstIndex = VariablesBindingSource.IndexOf(F)
            InsertNewVariable(F.Clone, VariablesBindingSource.IndexOf(F) + 1)
        Next
        VariablesBindingSource.ResumeBinding()
        VariablesBindingSource.ResetBindings(False)
        ' Change the curency to the first newly cloned variable.
        VariablesBindingSource.Position = firstIndex + 1
    End Sub

    ''' <summary>
    ''' Handles the <see cref=" AddNewVariableToolStripMenuItem.Click, BindingNavigatorAddNewItem.ButtonClick"/> event.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub AddNewVariableHandler(sender As Object, e As EventArgs) Handles AddNewVariableToolStripMenuItem.Click,
                                                                                 BindingNavigatorAddNewItem.ButtonClick
        ' The generic add command creates a numeric variable, the same as the numeric menu item.
        AddNewVariable(New FieldViewModel With {.Type = Lorvilor.QualityWindow.Models.Constants.FieldType.NUMERIC})
    End Sub

    ''' <summary>
    ''' Handles the <see cref=" AddNewNumericVariableToolStripMenuItem.Click"/> event.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub AddNewNumericVariableToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AddNewNumericVariableToolStripMenuItem.Click
        AddNewVariable(New FieldViewModel With {.Type = Lorvilor.QualityWindow.Models.Constants.FieldType.NUMERIC})
    End Sub

    ''' <summary>
    ''' Handles the <see cref=" AddNewAverageVariableToolStripMenuItem.Click"/> event.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub AddNewAverageVariableToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AddNewAverageVariableToolStripMenuItem.Click
        AddNewVariable(New FieldViewModel With {.Type = Lorvilor.QualityWindow.Models.Constants.FieldType.AVERAGE})
    End Sub

    ''' <summary>
    ''' Handles the <see cref=" AddNewCalculatedVariableToolStripMenuItem.Click"/> event.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub AddNewCalculatedVariableToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AddNewCalculatedVariableToolStripMenuItem.Click
        AddNewVariable(New FieldViewModel With {.Type = Lorvilor.QualityWindow.Models.Constants.FieldType.CALCULATED})
    End Sub

    ''' <summary>
    ''' Handles the <see cref=" AddNewRangeVariableToolStripMenuItem.Click"/> event.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub AddNewRangeVariableToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AddNewRangeVariableToolStripMenuItem.Click
        AddNewVariable(New FieldViewModel With {.Type = Lorvilor.QualityWindow.Models.Constants.FieldType.RANGE})
    End Sub

    ''' <summary>
    ''' Handles the <see cref=" AddNewTextVariableToolStripMenuItem.Click"/> event.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub AddNewTextVariableToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AddNewTextVariableToolStripMenuItem.Click
        ' New text variables start with a length of 50.
        AddNewVariable(New FieldViewModel With {.Type = Lorvilor.QualityWindow.Models.Constants.FieldType.TEXT, .Length = 50})
    End Sub

    ''' <summary>
    ''' Handles the <see cref=" AddNewPopupVariableToolStripMenuItem.Click"/> event.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub AddNewPopupVariableToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AddNewPopupVariableToolStripMenuItem.Click
        ' New popup variables start with a length of 1.
        AddNewVariable(New FieldViewModel With {.Type = Lorvilor.QualityWindow.Models.Constants.FieldType.POPUP, .Length = 1})
    End Sub

    ''' <summary>
    ''' Handles the <see cref=" AddNewLookupVariableToolStripMenuItem.Click"/> event.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub AddNewLookupVariableToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AddNewLookupVariableToolStripMenuItem.Click
        ' New lookup variables start with a length of 1.
        AddNewVariable(New FieldViewModel With {.Type = Lorvilor.QualityWindow.Models.Constants.FieldType.LOOKUP, .Length = 1})
    End Sub

    ''' <summary>
    ''' Handles the <see cref=" VariablesBindingSource.ListChanged"/> event.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="ListChangedEventArgs"/> instance containing the event data.</param>
    Private Sub VariablesBindingSource_ListChanged(sender As Object, e As ListChangedEventArgs) Handles VariablesBindingSource.ListChanged
        ' Adds made through AddNewVariable and InsertNewVariable turn this event off and set the
        ' position themselves, so this branch handles only the other adds.
        If e.ListChangedType = ListChangedType.ItemAdded Then
            ' Move the position / current row to the newly added row.
            VariablesBindingSource.Position = e.NewIndex
        ElseIf e.ListChangedType = ListChangedType.ItemChanged Then
            If e.PropertyDescriptor.Name = "Type" Then
                ' If the Variable Type property was changed, then update the ability 
                ' of cells to be edited in the GridView.
                UpdateCellReadOnly(e.NewIndex)
                UpdateGridViewRowCellStyles(e.NewIndex)
                GridViewDataGrid.InvalidateRow(e.NewIndex)

            End If
        End If
    End Sub

#End Region

    Private Sub TemplateViewPropertyGrid_SelectedGridItemChanged(sender As Object, e As System.Windows.Forms.SelectedGridItemChangedEventArgs) Handles TemplateViewPropertyGrid.SelectedGridItemChanged
        TemplateViewPropertyGrid.SelectAll
        ' Template help follows the selection only while the help button is checked.
        If HelpPanelToolStripButton.Checked Then
            NavigateTemplateViewHelp()
        End If

    End Sub

    Private Sub PropertiesTabControl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PropertiesTabControl.SelectedIndexChanged
        If PropertiesTabControl.SelectedTab Is VariableViewTabPage Then

            ' The variable view is the only tab with the references panel enabled.
            BindingNavigatorAddNewItem.Enabled = True
            BindingNavigatorMoveFirstItem.Enabled = True
            BindingNavigatorMovePreviousItem.Enabled = True
            BindingNavigatorPositionItem.Enabled = True
            BindingNavigatorMoveNextItem.Enabled = True
            BindingNavigatorMoveLastItem.Enabled = True
            CopyToolStripButton.Enabled = True
            PasteToolStripButton.Enabled = True
            BindingNavigatorDeleteItem.Enabled = True
            UndoToolStripButton.Enabled = True
            ReferencesPanelToolStripButton.Enabled = True
            HelpPanelToolStripButton.Enabled = True

        ElseIf PropertiesTabControl.SelectedTab Is GridViewTabPage Then

            BindingNavigatorAddNewItem.Enabled = True
            BindingNavigatorMoveFirstItem.Enabled = True
            BindingNavigatorMovePreviousItem.Enabled = True
            BindingNavigatorPositionItem.Enabled = True
            BindingNavigatorMoveNextItem.Enabled = True
            BindingNavigatorMoveLastItem.Enabled = True
            CopyToolStripButton.Enabled = True
            PasteToolStripButton.Enabled = True
            BindingNavigatorDeleteItem.Enabled = True
            UndoToolStripButton.Enabled = True
            ' The grid view has the same commands as the variable view, except the references
            ' panel.
            ReferencesPanelToolStripButton.Enabled = False
            HelpPanelToolStripButton.Enabled = True

        ElseIf PropertiesTabControl.SelectedTab Is TemplateViewTabPage Then

            ' The template view edits a single object, so record navigation, add, copy, paste and
            ' delete are all off. Undo and help stay available.
            BindingNavigatorAddNewItem.Enabled = False
            BindingNavigatorMoveFirstItem.Enabled = False
            BindingNavigatorMovePreviousItem.Enabled = False
            BindingNavigatorPositionItem.Enabled = False
            BindingNavigatorMoveNextItem.Enabled = False
            BindingNavigatorMoveLastItem.Enabled = False
            CopyToolStripButton.Enabled = False
            PasteToolStripButton.Enabled = False
            BindingNavigatorDeleteItem.Enabled = False
            UndoToolStripButton.Enabled = True
            ReferencesPanelToolStripButton.Enabled = False
            HelpPanelToolStripButton.Enabled = True

        Else

            ' The message log file is loaded each time its tab is selected.
            If PropertiesTabControl.SelectedTab Is MessageLogTabPage Then
                TextFileEditor1.LoadFile()
            End If
            ' Any other tab turns off every toolbar command, including undo and help.
            BindingNavigatorAddNewItem.Enabled = False
            BindingNavigatorMoveFirstItem.Enabled = False
            BindingNavigatorMovePreviousItem.Enabled = False
            BindingNavigatorPositionItem.Enabled = False
            BindingNavigatorMoveNextItem.Enabled = False
            BindingNavigatorMoveLastItem.Enabled = False
            CopyToolStripButton.Enabled = False
            PasteToolStripButton.Enabled = False
            BindingNavigatorDeleteItem.Enabled = False
            UndoToolStripButton.Enabled = False
            ReferencesPanelToolStripButton.Enabled = False
            HelpPanelToolStripButton.Enabled = False

        End If

    End Sub

    Private Function FindGridItem(ByVal collection As GridItemCollection, propertyName As String) As GridItem
        ' These locals belong to this call only; nested results come back as return values.
        Dim found As Boolean
        Dim rv As GridItem
        For Each g As GridItem In collection
            If g.GridItemType = GridItemType.Property AndAlso g.PropertyDescriptor.Name = propertyName Then
                found = True
                rv = g
                Exit For
            End If
            If g.GridItems.Count > 0 Then
                ' A match in a nested collection comes back through the recursive call's return
                ' value.
                rv = FindGridItem(g.GridItems, propertyName)
                If rv IsNot Nothing Then
                    found = True
                    Exit For
                End If
            End If
        Next
        If found Then
            Return rv
        Else
            Return Nothing
        End If
    End Function

#Region " Context Help "

    ''' <summary>
    ''' Handles the InfoWindowToolStripButton.Click event.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Private Sub InfoWindowToolStripButton_Click(sender As Object, e As EventArgs)
        ShowHideHelpPane(HelpPanelToolStripButton.Checked)
    End Sub

    ''' <summary>
    ''' Navigates the variable view help.
    ''' </summary>
    Private Sub NavigateVariableViewHelp()
        Dim helpFile As Uri
        Dim helpContextId As String

        helpContextId = GetHelpContextAttributeValue(VariableViewPropertyGrid.SelectedGridItem.PropertyDescriptor)

        If Not String.IsNullOrEmpty(helpContextId) Then
            ' Get the Uri of the Help file.
            helpFile = AdminViewModel.Instance.GetHelpFileUri(helpContextId)
            VariableViewHelpViewer.Navigate(helpFile)
        End If
    End Sub

    ''' <summary>
    ''' Navigates the grid view help.
    ''' </summary>
    Private Sub NavigateGridViewHelp()
        Dim helpFile As Uri
        Dim helpContextId As String

        Dim propName As String = GridViewDataGrid.CurrentCell.OwningColumn.DataPropertyName

        ' The help context comes from the bound item's property with the column's
        ' DataPropertyName. That makes it the same attribute the property grids use. An unbound
        ' column gives Nothing and so no navigation.
        Dim prop As PropertyDescriptor = VariablesBindingSource.CurrencyManager.GetItemProperties()(propName)

        helpContextId = GetHelpContextAttributeValue(prop)

        If Not String.IsNullOrEmpty(helpContextId) Then
            ' Get the Uri of the Help file.
            helpFile = AdminViewModel.Instance.GetHelpFileUri(helpContextId)
            GridViewHelpViewer.Navigate(helpFile)
        End If
    End Sub

    ''' <summary>
    ''' Navigates the template view help.
    ''' </summary>
    Private Sub NavigateTemplateViewHelp()
        Dim helpFile As Uri
        Dim helpContextId As String

        helpContextId = GetHelpContextAttributeValue(TemplateViewPropertyGrid.SelectedGridItem.PropertyDescriptor)

        If Not String.IsNullOrEmpty(helpContextId) Then
            ' Get the Uri of the Help file.
            helpFile = AdminViewModel.Instance.GetHelpFileUri(helpContextId)
            TemplateViewHelpViewer.Navigate(helpFile)
        End If

    End Sub

    ''' <summary>
    ''' Gets the help context attribute value.
    ''' </summary>
    ''' <param name="prop">The prop.</param>
    ''' <returns>System.String.</returns>
    Private Function GetHelpContextAttributeValue(prop As PropertyDescriptor) As String
        Dim helpContext As HelpContextAttribute

        If prop IsNot Nothing Then
            helpContext = prop.Attributes(GetType(HelpContextAttribute))

            If helpContext IsNot Nothing Then
                Return helpContext.HelpContextID
            End If
        End If

        ' An empty string, never Nothing, is returned when the property or its
        ' HelpContextAttribute is missing. Callers then skip navigation through IsNullOrEmpty.
        Return ""
    End Function

    ''' <summary>
    ''' Handles the VariableViewPropertyGrid.HelpRequested event.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="hlpevent">The <see cref="HelpEventArgs"/> instance containing the event data.</param>
    Private Sub VariableViewPropertyGrid_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles VariableViewPropertyGrid.HelpRequested
        ' The pane is shown before navigating so the viewer is visible when the page loads.
        ShowHideHelpPane(True)
        NavigateVariableViewHelp()
        ' Marking the event handled stops the help request from going on to parent controls.
        hlpevent.Handled = True
    End Sub

#End Region

#Region "GridView UI"

    ''' <summary>
    ''' Updates the style of the cell at the given indexes.
    ''' </summary>
    ''' <param name="columnIndex">Index of the column.</param>
    ''' <param name="rowIndex">Index of the row.</param>
    Private Sub UpdateGridViewCellStyle(columnIndex As Integer, rowIndex As Integer)
        Dim _Cell As DataGridViewCell = GridViewDataGrid(columnIndex, rowIndex)
        Dim _Style As DataGridViewCellStyle = GridViewDataGrid.DefaultCellStyle

        Dim columnName As String = GridViewDataGrid.Columns(columnIndex).DataPropertyName
        Dim field As FieldViewModel = _ViewModel.Fields(rowIndex)

        ' Precedence runs: read-only cells first, then the new-row marker in the variable number
        ' column, then the changed style. The changed style applies only when the application and
        ' the field are both already saved and the undo engine has a change for this column.
        If _Cell.ReadOnly Then
            ' Boolean columns get their own disabled style, separate from other read-only cells.
            If _Cell.OwningColumn.ValueType.Equals(GetType(Boolean)) Then
                _Style = _BooleanDisabledCellStyle
            Else
                _Style = _DisabledCellStyle
            End If
        ElseIf columnIndex = _GridViewVariableNumberColumn.Index Then
            ' In the variable number column, a field that isn't new keeps the grid's default
            ' style.
            If field.IsNew Then
                _Style = _NewCellStyle
            End If
        Else
            ' Set cell style of boolean values.
            If _Cell.OwningColumn.ValueType Is GetType(Boolean) Then
                _Style = _BooleanCellStyle
                If (Not _ViewModel.IsNew AndAlso Not field.IsNew AndAlso ViewModel.UndoEngine.CanUndo(field, columnName)) Then
                    _Style = _BooleanChangedCellStyle
                End If
            Else ' Set cell style of non-boolean values.
                If (Not _ViewModel.IsNew AndAlso Not field.IsNew AndAlso ViewModel.UndoEngine.CanUndo(field, columnName)) Then
                    _Style = _ChangedCellStyle
                End If
            End If
        End If
        _Cell.Style = _Style
    End Sub

    ''' <summary>
    ''' Updates the style of all cells in the GridView.
    ''' </summary>
    Private Sub UpdateGridViewCellStyles()
        For rowIndex As Integer = 0 To GridViewDataGrid.RowCount - 1
            For columnIndex As Integer = 0 To GridViewDataGrid.ColumnCount - 1
                UpdateGridViewCellStyle(columnIndex, rowIndex)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Updates the style of all cells in the row at the given index.
    ''' </summary>
    ''' <param name="rowIndex">Index of the row.</param>
    Private Sub UpdateGridViewRowCellStyles(rowIndex As Integer)
        ' Indexes from list events may fall outside the grid's rows, and those are ignored.
        If rowIndex >= 0 AndAlso rowIndex < GridViewDataGrid.RowCount Then
            For columnIndex As Integer = 0 To GridViewDataGrid.ColumnCount - 1
                UpdateGridViewCellStyle(columnIndex, rowIndex)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Determines whether the column at the given index is the rule list.
    ''' </summary>
    ''' <param name="columnIndex">Index of the column.</param>
    ''' <returns><c>true</c> if this is the rule list column, <c>false</c> otherwise.</returns>
    Private Function IsRulesColumn(columnIndex As Integer) As Boolean
        ' This is matched by DataPropertyName too, so it depends on the bound property keeping the
        ' name "Rules".
        Return GridViewDataGrid.Columns(columnIndex).DataPropertyName = "Rules"
    End Function

    ''' <summary>
    ''' Determines whether the column at the given index is always visible when the cell is disabled.
    ''' </summary>
    ''' <param name="columnIndex">Index of the column.</param>
    ''' <returns><c>true</c> if the column is always visible when the cell is disabled, <c>false</c> otherwise.</returns>
    Private Function IsAlwaysVisibleWhenDisabledColumn(columnIndex As Integer) As Boolean
        Dim _DataPropertyName As String = GridViewDataGrid.Columns(columnIndex).DataPropertyName
        ' Rows are matched by DataPropertyName, so renaming a bound property breaks this match
        ' without any error.
        Return _DataPropertyName = "VariableNumber" OrElse
            _DataPropertyName = "Type" OrElse
            _DataPropertyName = "Length" OrElse
            _DataPropertyName = "ID"
    End Function

    ''' <summary>
    ''' Handles the GridViewDataGrid.CellEnter event.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="DataGridViewCellEventArgs"/> instance containing the event data.</param>
    Private Sub GridViewDataGrid_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles GridViewDataGrid.CellEnter
        ' Row -1 is the header. Both the old and new rows are repainted so the highlight moves,
        ' and the old index is checked first because that row may have been removed since.
        If e.RowIndex >= 0 AndAlso e.RowIndex <> _highlightedGridRowIndex Then
            If _highlightedGridRowIndex >= 0 AndAlso _highlightedGridRowIndex < GridViewDataGrid.RowCount Then
                GridViewDataGrid.InvalidateRow(_highlightedGridRowIndex)
            End If
            GridViewDataGrid.InvalidateRow(e.RowIndex)
            _highlightedGridRowIndex = e.RowIndex
        End If

        ' Help follows the current cell only while the help pane is shown.
        If HelpPaneVisible Then
            NavigateGridViewHelp()
        End If
    End Sub

    Private Sub OnViewModelOpenComplete(sender As Object, e As EventArgs)
        ' The template grid is refreshed so it shows the values of the newly opened application.
        Me.TemplateViewPropertyGrid.Refresh()
        ' The message log path is set whenever an application opens, so the log tab reads the
        ' opened application's file.
        Me.TextFileEditor1.FileName = ViewModel.GetMessageLogAbosultePath
        LoadChangeLog()
    End Sub

    Private Sub ReferencesDataGridView_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles ReferencesDataGridView.DataError
        'do nothing (prevents formatting errors)
        e.ThrowException = False
    End Sub

    ''' <summary>
    ''' Adds the new variable.
    ''' </summary>
    ''' <param name="value">The value.</param>
    Private Sub AddNewVariable(ByVal value As FieldViewModel)
        ' ListChanged is turned off during the add, so VariablesBindingSource_ListChanged doesn't
        ' move the position part way through. ResetBindings(False) then refreshes the list once
        ' without re-reading its schema.
        VariablesBindingSource.RaiseListChangedEvents = False
        ViewModel.AddField(value)
        VariablesBindingSource.RaiseListChangedEvents = True
        VariablesBindingSource.ResetBindings(False)
        VariablesBindingSource.MoveLast()
    End Sub

    ''' <summary>
    ''' Inserts the new variable.
    ''' </summary>
    ''' <param name="value">The value.</param>
    ''' <param name="index">The index.</param>
    Private Sub InsertNewVariable(ByVal value As FieldViewModel, ByVal index As Integer)
        ' This uses the same suppression as AddNewVariable. The caller's index becomes the current
        ' row once the bindings are refreshed.
        VariablesBindingSource.RaiseListChangedEvents = False
        ViewModel.InsertField(index, value)
        VariablesBindingSource.RaiseListChangedEvents = True
        VariablesBindingSource.ResetBindings(False)
        VariablesBindingSource.Position = index
    End Sub

    Private Sub ImportVariablesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ImportVariablesToolStripMenuItem.Click
        Dim selectedIndex As Integer = -1
        Dim selectedFields As IEnumerable(Of FieldViewModel)
        Using dlg As New ImportVariablesDialog
            ' At positions 0 and 1, inserting is turned off, so imported variables can only be
            ' appended below the first two rows.
            If VariablesBindingSource.Position < 2 Then
                dlg.InsertSelectedVariables = False
                dlg.EnableInsertSelectedVariables = False
            Else
                dlg.InsertSelectedVariables = True
                dlg.EnableInsertSelectedVariables = True
            End If
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                VariablesBindingSource.RaiseListChangedEvents = False
                ' Clone the list of variables.
                selectedFields = (From F As FieldViewModel In dlg.SelectedVariables
                                  Select CType(F.Clone, FieldViewModel)).ToList
                ' Check if should insert variables or append.
                If dlg.InsertSelectedVariables AndAlso VariablesBindingSource.Position < VariablesBindingSource.Count - 1 Then
                    ViewModel.InsertFields(VariablesBindingSource.Position, selectedFields)
                Else
                    ViewModel.AddFields(selectedFields)
                End If
                VariablesBindingSource.RaiseListChangedEvents = True
                VariablesBindingSource.ResetBindings(False)

                If selectedIndex <> -1 Then
                    VariablesBindingSource.Position = selectedIndex
                Else
                    VariablesBindingSource.MoveLast()
                End If
            End If
        End Using
    End Sub

    Private Sub ExportVariablesToToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExportVariablesToToolStripMenuItem.Click
        Using dlg As New ExportVariablesDialog
            Dim fields As New List(Of FieldViewModel)
            ' Export is sorted by VariableNumber because SelectedRows does not follow grid order.
            For Each row As DataGridViewRow In PropViewDataGrid.SelectedRows
                fields.Add(CType(row.DataBoundItem, FieldViewModel))
            Next
            dlg.SelectedVariables = (From F As FieldViewModel In fields
                                     Select F
                                     Order By F.VariableNumber).ToList
            dlg.ShowDialog(Me)
        End Using
    End Sub

#End Region


    Public Delegate Sub SaveButtonClickedEventHandler(sender As Object, e As EventArgs)

    Protected Sub RaiseSaveButtonClicked()
        RaiseEvent SaveButtonClicked(Me, EventArgs.Empty)
    End Sub

    Public Delegate Sub SaveAsButtonClickedEventHandler(sender As Object, e As EventArgs)

    Protected Sub RaiseSaveAsButtonClicked()
        RaiseEvent SaveAsButtonClicked(Me, EventArgs.Empty)
    End Sub

    Public Delegate Sub ArchiveButtonClickedEventHandler(sender As Object, e As EventArgs)

    Protected Sub RaiseArchiveButtonClicked()
        RaiseEvent ArchiveButtonClicked(Me, EventArgs.Empty)
    End Sub

    Private Sub OnPropertyGridViewEditControlFocus(sender As Object, e As EventArgs)
        VariableViewPropertyGrid.SelectAll()
    End Sub

    ''' <summary>
    ''' Handles the VariablesContextMenuStrip.Opening event.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="CancelEventArgs"/> instance containing the event data.</param>
    Private Sub VariablesContextMenuStrip_Opening(sender As Object, e As CancelEventArgs) Handles VariablesContextMenuStrip.Opening
        ' Menu items keep their Enabled state from the last opening, so everything is enabled
        ' again first and then narrowed by the rules below.
        For Each obj As Object In VariablesContextMenuStrip.Items
            If TypeOf obj Is ToolStripMenuItem Then
                CType(obj, ToolStripMenuItem).Enabled = True
            End If
        Next

        ' Positions 0 and 1 can't be copied, deleted, duplicated or inserted before. Import and
        ' paste observe the same two-row limit.
        If VariablesBindingSource.Position <= 1 Then
            CopyVariableToolStripMenuItem.Enabled = False
            DeleteVariableToolStripMenuItem.Enabled = False
            DuplicateVariableToolStripMenuItem.Enabled = False
            PasteVariableToolStripMenuItem.Enabled = False
            InsertVariableToolStripMenuItem.Enabled = False
        ElseIf VariablesBindingSource.Position = VariablesBindingSource.Count - 1 Then
            InsertVariableAfterToolStripMenuItem.Enabled = False
        End If

        If Not CopyPasteHelper.ContainsFields() Then
            PasteVariableAfterToolStripMenuItem.Enabled = False
            PasteVariableToolStripMenuItem.Enabled = False
        End If

        If PropertiesTabControl.SelectedTab Is GridViewTabPage Then
            SelectAllDataToolStripMenuItem.Enabled = True
            CopyDataToolStripMenuItem.Enabled = True
            PasteDataToolStripMenuItem.Enabled = True
            ReplaceDataToolStripMenuItem.Enabled = True
            FillDataToolStripMenuItem.Enabled = True
            ' Revert is offered only when the undo engine holds a change to roll back.
            If ViewModel.UndoEngine.CanUndo Then
                RevertCellDataToolStripMenuItem.Enabled = True
            Else
                RevertCellDataToolStripMenuItem.Enabled = False
            End If
        Else
            SelectAllDataToolStripMenuItem.Enabled = False
            CopyDataToolStripMenuItem.Enabled = False
            PasteDataToolStripMenuItem.Enabled = False
            ReplaceDataToolStripMenuItem.Enabled = False
            FillDataToolStripMenuItem.Enabled = False
            RevertCellDataToolStripMenuItem.Enabled = False
        End If

    End Sub

    Private Sub VariableViewCopyHandler(sender As Object, e As EventArgs)
        Dim selectedVariables As New List(Of FieldViewModel)
        Dim fields As IEnumerable(Of FieldViewModel)
        ' Copy is sorted by VariableNumber too, so a paste inserts the variables in numbered order
        ' whatever order they were selected in.
        For Each row As DataGridViewRow In PropViewDataGrid.SelectedRows
            selectedVariables.Add(CType(row.DataBoundItem, FieldViewModel))
        Next
        fields = (From F As FieldViewModel In selectedVariables
                  Select F
                  Order By F.VariableNumber).ToList
        CopyPasteHelper.SetFields(fields)

    End Sub

    Private Sub VariableViewPasteHandler(sender As Object, e As EventArgs)
        Dim fields As IEnumerable(Of FieldViewModel)
        fields = CopyPasteHelper.GetFields
        If fields IsNot Nothing Then
            Dim index As Integer = VariablesBindingSource.Position
            Dim currPos As Integer = index
            ' Nothing is pasted above index 2, matching the context menu, which disables paste and
            ' insert for positions 0 and 1. Pasting three variables at position 0 puts them at 2,
            ' 3 and 4.
            If index < 2 Then index = 2
            VariablesBindingSource.SuspendBinding()
            For Each f As FieldViewModel In fields
                ' Each clipboard field is cloned, so the same clipboard contents can be pasted
                ' again, and the index moves up by one to keep the copied order.
                InsertNewVariable(f.Clone, index)
                index += 1
            Next
            VariablesBindingSource.ResetBindings(False)
            VariablesBindingSource.ResumeBinding()
            ' The cursor goes back to the row that was current before the paste, not to the pasted
            ' rows.
            VariablesBindingSource.Position = currPos
        End If
    End Sub


End Class
