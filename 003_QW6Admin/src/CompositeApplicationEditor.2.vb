' Builds and wires up an editor control for an application's variables, which are shown as
' FieldViewModel rows in two grids. The constructor prepares shared cell styles and hooks the
' document list and the admin view model's application-change event, and Dispose removes those
' same handlers. PropViewDataGrid binds through VariablesBindingSource, whose current item drives
' both the property grid and the references list. Rows can be dragged to reorder ViewModel.Fields:
' list-change notifications are suspended during the moves and the bindings are reset once
' afterwards. A selection change in either grid rebuilds ViewModel.SelectedFields, which also
' decides whether the delete commands are enabled.
Imports QW.Logging
Imports System.ComponentModel
Imports PELTENOR.Tools
Imports Lorvilor.QualityWindow.Legacy.Windows.Application
Imports PELTENOR.DocComposer
Imports PELTENOR.DocComposer.UI
Imports PELTENOR.UI.WinForms

Partial Public Class CompositeApplicationEditor
    Inherits System.Windows.Forms.UserControl

    ' The fields and controls are declared once, in CompositeApplicationEditor.vb and .designer.vb.

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Runs straight after InitializeComponent, so the designer-created grid has double
        ' buffering, cell selection and the shared CellPainting handler before any data is bound.
        ApplyGridRowSelectionStyle(Me.GridViewDataGrid)

#If Not DEBUG Then
        ' In release builds the support and audit-log buttons appear only when preview features
        ' are enabled; in debug builds this If is compiled out, so they are always shown.
        If AdminViewModel.Instance.Settings.GlobalOptions.EnablePreviewFeatures Then
#End If
            Me.SupportActionsStripButton.Visible = True
            Me.AuditLogsStripButton.Visible = True
            Me.AuditLogSeparator.Visible = True
#If Not DEBUG Then
        End If
#End If

        Me.TextFileEditor1.NewClearsText = True

        AddHandler Me.ApplicationDocumentsView.RequestOpenApplication, AddressOf Me.OnRequestOpenApplication

        ' The handler sits on a long-lived singleton, which holds a reference to this control
        ' until Dispose removes it; without that removal, a disposed editor would keep receiving
        ' the event.
        AddHandler AdminViewModel.Instance.CurrentApplicationChanged, AddressOf Me.OnCurrentApplicationChanged

        Me._VariableViewPropertyGridHelper = New PropertyGridHelper(Me.VariableViewPropertyGrid)
        Me._VariableViewPropertyGridHelper.ContextMenuEnabled = False

        Me.VariablesBindingNavigator.UseCustomToolstripRenderer()

        ' Default, New and Disabled Styles used to color Cells in both PropertyView and the Grid View
        Me._NewCellStyle = New DataGridViewCellStyle(Me.GridViewDataGrid.DefaultCellStyle)
        Me._NewCellStyle.BackColor = Color.LightGreen

        Me._ChangedCellStyle = New DataGridViewCellStyle(Me.GridViewDataGrid.DefaultCellStyle)
        Me._ChangedCellStyle.BackColor = Color.Yellow

        Me._BooleanCellStyle = New DataGridViewCellStyle(Me.GridViewDataGrid.DefaultCellStyle)
        Me._BooleanCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        ' Copied from the changed style rather than the default one, so a changed boolean cell
        ' keeps the yellow background and only adds centring.
        Me._BooleanChangedCellStyle = New DataGridViewCellStyle(Me._ChangedCellStyle)
        Me._BooleanChangedCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        Me._DisabledCellStyle = New DataGridViewCellStyle(Me.GridViewDataGrid.DefaultCellStyle)
        Me._DisabledCellStyle.BackColor = Color.Gainsboro
        Me._DisabledCellStyle.ForeColor = SystemColors.GrayText
        ' Selection colours equal the normal ones, so a disabled cell looks the same whether or
        ' not it is selected.
        Me._DisabledCellStyle.SelectionBackColor = Me._DisabledCellStyle.BackColor
        Me._DisabledCellStyle.SelectionForeColor = Me._DisabledCellStyle.ForeColor

        ' Derived from the disabled style, so a disabled boolean cell keeps the grey colours and
        ' adds centring.
        Me._BooleanDisabledCellStyle = New DataGridViewCellStyle(Me._DisabledCellStyle)
        Me._BooleanDisabledCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        Me._ErrorCellStyle = New DataGridViewCellStyle(Me.GridViewDataGrid.DefaultCellStyle)
        Me._ErrorCellStyle.BackColor = Color.Red

        Me._HelpPaneVisible = True

    End Sub

    ''' <summary>
    ''' Usable on any grid and throws ArgumentNullException when passed Nothing.
    ''' </summary>
    Public Shared Sub ApplyGridRowSelectionStyle(ByVal grid As DataGridView)
        If grid Is Nothing Then
            Throw New ArgumentNullException(NameOf(grid))
        End If

        grid.DoubleBuffer(True)

        grid.SelectionMode = DataGridViewSelectionMode.CellSelect
        grid.RowsDefaultCellStyle.SelectionBackColor = SelectedRowBackColor
        grid.RowsDefaultCellStyle.SelectionForeColor = SystemColors.WindowText

        grid.DefaultCellStyle.SelectionBackColor = SelectedRowBackColor
        grid.DefaultCellStyle.SelectionForeColor = SystemColors.WindowText

        grid.ColumnHeadersDefaultCellStyle.SelectionBackColor = SelectedRowBackColor
        grid.ColumnHeadersDefaultCellStyle.SelectionForeColor = SystemColors.WindowText

        ' Removing first keeps exactly one handler attached when this method is called again on
        ' the same grid; RemoveHandler does nothing if the handler was not attached.
        RemoveHandler grid.CellPainting, AddressOf GridCellPainting
        AddHandler grid.CellPainting, AddressOf GridCellPainting
    End Sub

    ''' <summary>
    ''' Changes only the style used for this paint pass, and only for data cells of grids in
    ''' CellSelect mode. A selected cell gets the system highlight, and an unselected editable cell
    ''' in the current cell's row gets the row background, so the whole row reads as current. Header
    ''' cells (index -1) and unselected read-only cells keep their normal style.
    ''' </summary>
    Private Shared Sub GridCellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs)
        Dim grid As DataGridView = TryCast(sender, DataGridView)

        If grid IsNot Nothing AndAlso
            e.RowIndex >= 0 AndAlso
            e.ColumnIndex >= 0 AndAlso
            grid.SelectionMode = DataGridViewSelectionMode.CellSelect Then
            ' The grid indexer takes the column first and the row second.
            If grid(e.ColumnIndex, e.RowIndex).Selected Then
                ' Cell is selected so make sure it looks selected
                e.CellStyle.SelectionBackColor = SystemColors.Highlight
                e.CellStyle.SelectionForeColor = SystemColors.HighlightText

            ElseIf Not grid(e.ColumnIndex, e.RowIndex).ReadOnly AndAlso
                grid.CurrentCell IsNot Nothing AndAlso
                e.RowIndex = grid.CurrentCell.RowIndex Then
                ' Cell is in the row containing the current cell and cell is editable
                e.CellStyle.BackColor = SelectedRowBackColor

                ' Make the current cell look selected
                If grid.CurrentCell IsNot Nothing AndAlso e.RowIndex = grid.CurrentCell.RowIndex AndAlso
                    e.ColumnIndex = grid.CurrentCell.ColumnIndex Then
                    e.CellStyle.SelectionBackColor = SystemColors.Highlight
                    e.CellStyle.SelectionForeColor = SystemColors.HighlightText

                Else
                    ' All other cells of the current cell's row.
                    e.CellStyle.SelectionBackColor = SelectedRowBackColor
                    e.CellStyle.SelectionForeColor = SystemColors.WindowText
                End If

            End If
        End If
    End Sub

#Region "AdminViewModel Event Handlers"
    ' Refresh the view when applications change on the back-end.
    Private Sub OnCurrentApplicationChanged(sender As Object, e As EventArgs)
        ' Reloads only when the changed application is the one this editor shows, matched by file
        ' name. If there is no instance, no current application or no bound view model, it does
        ' nothing.
        If AdminViewModel.Instance IsNot Nothing AndAlso
           AdminViewModel.Instance.CurrentApplication IsNot Nothing AndAlso
           Me._ViewModel IsNot Nothing AndAlso
           AdminViewModel.Instance.CurrentApplication.FileName = Me._ViewModel.FileName Then

            Me.ApplicationDocumentsView.LoadDocuments()
        End If
    End Sub
#End Region

#Region "ApplicationDocumentsView Event Handlers"
    Private Sub OnRequestOpenApplication(sender As Object, e As RequestOpenApplicationEventArgs)
        AdminViewModel.Instance.OpenApplication(e.ApplicationFileName)
    End Sub
#End Region

#Region "Overrides"
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing Then
                If Me.components IsNot Nothing Then
                    Me.components.Dispose()
                End If

                RemoveHandler Me.ApplicationDocumentsView.RequestOpenApplication, AddressOf Me.OnRequestOpenApplication

                ' TryGetInstance may return Nothing; in that case there is no subscription to
                ' remove.
                Dim adminModel = AdminViewModel.TryGetInstance
                If adminModel IsNot Nothing Then
                    RemoveHandler adminModel.CurrentApplicationChanged, AddressOf Me.OnCurrentApplicationChanged
                End If
            End If
        Finally
            ' This sits in Finally so the base control is disposed even if unhooking throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' Columns are matched by position, so the designer's column order must stay number, name,
        ' type, length.
        Me.PropViewDataGrid.Columns(0).DataPropertyName = "VariableNumber"
        Me.PropViewDataGrid.Columns(1).DataPropertyName = "Name"
        Me.PropViewDataGrid.Columns(2).DataPropertyName = "Type"
        Me.PropViewDataGrid.Columns(3).DataPropertyName = "Length"
        ' Bound again now that the columns are named: Mono's grid maps columns to properties only when it binds.
        Me.PropViewDataGrid.DataSource = Nothing
        Me.PropViewDataGrid.DataSource = Me.VariablesBindingSource
        Me.PropViewDataGrid.AllowUserToDeleteRows = False

        ' Designer columns are discarded, and the references grid builds its columns from whatever
        ' items ReferencesBindingSource holds.
        Me.ReferencesDataGridView.Columns.Clear()
        Me.ReferencesDataGridView.AutoGenerateColumns = True
        Me.ReferencesDataGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        Me.ReferencesDataGridView.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.False

        Me.GridViewDataGrid.AutoGenerateColumns = True
        Me.GridViewDataGrid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

        Me.VariableViewPropertyGrid.WireEditControlFocusEvent(AddressOf Me.OnPropertyGridViewEditControlFocus)

        ' Script Tab Not Relevant Yet
        PropertiesTabControl.TabPages.Remove(Me.ScriptTabPage)

        ' The first tab is shown without a Selecting event, so its copy/paste handlers are attached here.
        Me.WireEventHandlers(PropertiesTabControl.SelectedTab)

        ' Show or Hide Help Panel as needed
        Me.ShowHideHelpPane(AdminViewModel.Instance.Settings.ShowHelpPanel)

        ' Show or hide References Panel as needed
        Me.ShowHideReferencesPane(AdminViewModel.Instance.Settings.ShowReferencesPanel)
    End Sub
#End Region

#Region "Handles PropViewDataGrid Events"
    Private Sub PropViewDataGrid_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles PropViewDataGrid.CellFormatting
        ' Only the first column is coloured, so a row's number cell shows whether its field is
        ' new, changed or unchanged. The header row (-1) is skipped.
        If e.RowIndex = -1 OrElse e.ColumnIndex <> 0 Then Return
        If Me.ViewModel Is Nothing Then Return

        Dim fld As Object

        ' Any exception while reading the bound item is treated as having no item, and the cell
        ' style is then left alone.
        Try
            fld = PropViewDataGrid.Rows(e.RowIndex).DataBoundItem
        Catch ex As Exception
            fld = Nothing
        End Try

        If fld IsNot Nothing Then
            Dim fvm As FieldViewModel = CType(fld, FieldViewModel)

            ' IsNew is checked first, so a new field that has also been edited stays green rather
            ' than yellow.
            If fvm.IsNew Then
                e.CellStyle = _NewCellStyle

            ElseIf fvm.IsChanged Then
                e.CellStyle = _ChangedCellStyle

            Else
                e.CellStyle = Me.PropViewDataGrid.DefaultCellStyle

            End If
        End If
    End Sub

    Private Sub PropViewDataGrid_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles PropViewDataGrid.DataError
        ' Setting ThrowException to False drops conversion and validation errors raised by the
        ' grid, so they are not thrown.
        e.ThrowException = False
    End Sub

    Private Sub PropViewDataGrid_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles PropViewDataGrid.DragDrop
        If e.Effect = DragDropEffects.Move Then
            ' The drag data is expected to be a List(Of DataGridViewRow). DragOver allows Move
            ' only for such a list that excludes the first two rows.
            Dim rows = CType(e.Data.GetData(GetType(List(Of DataGridViewRow))), List(Of DataGridViewRow))
            Dim desiredRowInd = PropViewDataGrid.InsertionMark.Index
            Dim displayRect = PropViewDataGrid.GetRowDisplayRectangle(desiredRowInd, True)
            Dim selectedRowInd As Integer = 0
            Dim currentRowInd As Integer = 0

            ' An index of -1 means no insertion mark is set, so nothing is moved.
            If desiredRowInd <> -1 Then
                ' A mark shown after its row means the drop point is the following index.
                If PropViewDataGrid.InsertionMark.AppearsAfterItem Then desiredRowInd += 1
                ' Sorted by current grid index, so the moved fields keep their original relative
                ' order at the drop point.
                Dim movedFields = (From row In rows Select row, f = CType(row.DataBoundItem, FieldViewModel) Order By row.Index Select f).ToList

                ' Notifications are off while Fields is rearranged, so the grid does not rebind
                ' after each Move; ResetBindings below refreshes it once.
                VariablesBindingSource.RaiseListChangedEvents = False

                ' Example moving up: fields at 5 and 6 dropped before row 2. The first moves 5→2
                ' and desired becomes 3; the second, still at 6, moves 6→3, giving 2 and 3.
                ' Example moving down: fields at 2 and 3 dropped before row 6. Each in turn sits
                ' at index 2 and moves to 5, ending as 4 and 5 in their original order.
                For Each fvm In movedFields
                    currentRowInd = ViewModel.Fields.IndexOf(fvm)
                    ' A field from above the drop point frees its slot, so it lands one index
                    ' before it.
                    selectedRowInd = If(currentRowInd < desiredRowInd, desiredRowInd - 1, desiredRowInd)
                    If currentRowInd <> selectedRowInd Then
                        ViewModel.Fields.Move(currentRowInd, selectedRowInd)
                        ' Inserting above the drop point pushes that point down one, so the next
                        ' field lands after this one.
                        If currentRowInd > selectedRowInd Then
                            desiredRowInd += 1
                        End If
                    End If
                Next

                VariablesBindingSource.RaiseListChangedEvents = True
                VariablesBindingSource.ResetBindings(False)

                ' The first moved field becomes current, which updates the property grid and
                ' references through CurrentChanged; each moved row still found is then selected.
                For row = 0 To movedFields.Count - 1
                    If row = 0 Then
                        VariablesBindingSource.Position = VariablesBindingSource.IndexOf(movedFields(row))
                    End If
                    selectedRowInd = VariablesBindingSource.IndexOf(movedFields(row))
                    If selectedRowInd <> -1 Then
                        PropViewDataGrid.Rows(selectedRowInd).Selected = True
                    End If
                Next
            End If
        End If
    End Sub

    Private Sub PropViewDataGrid_DragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles PropViewDataGrid.DragOver
        Dim sourceGrid As DataGridViewEx = CType(sender, DataGridViewEx)
        Dim rows = CType(e.Data.GetData(GetType(List(Of DataGridViewRow))), List(Of DataGridViewRow))

        Dim mousepoint As Point = sourceGrid.PointToClient(New Point(e.X, e.Y))
        Dim desiredRowIndex = sourceGrid.InsertionMark.NearestIndex(mousepoint)

        ' The first two rows are fixed. A drop at an index below 2, a drag that includes either of
        ' those rows, or drag data that is not a row list all get no effect.
        If rows IsNot Nothing AndAlso desiredRowIndex >= 2 AndAlso Not rows.Any(Function(t) t.Index < 2) Then
            e.Effect = DragDropEffects.Move
            Dim displayRect = sourceGrid.GetRowDisplayRectangle(desiredRowIndex, False)

            ' The lower half of a row draws the mark after the row and the upper half before it.
            If mousepoint.Y > displayRect.Top + displayRect.Height / 2 Then
                sourceGrid.InsertionMark.AppearsAfterItem = True
            Else
                sourceGrid.InsertionMark.AppearsAfterItem = False
            End If

            ' DragDrop reads this index and AppearsAfterItem to decide where the fields go.
            sourceGrid.InsertionMark.Index = desiredRowIndex
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub PropViewDataGrid_DragLeave(ByVal sender As Object, ByVal e As EventArgs) Handles PropViewDataGrid.DragLeave
        ' Hides the mark when the drag leaves; DragDrop treats -1 as having no target.
        PropViewDataGrid.InsertionMark.Index = -1
    End Sub

    Private Sub PropViewDataGrid_QueryContinueDrag(ByVal sender As Object, ByVal e As QueryContinueDragEventArgs) Handles PropViewDataGrid.QueryContinueDrag
        If e.EscapePressed = True Then
            ' Pressing Escape during the drag cancels it, so no DragDrop occurs.
            e.Action = DragAction.Cancel
        End If
    End Sub

    Private Sub PropViewDataGrid_CellMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles PropViewDataGrid.CellMouseEnter
        ' Only the most recently entered cell is kept; each entry overwrites the last.
        _gridMouseLocation = e
    End Sub

    Private Sub VariablesBindingSource_CurrentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VariablesBindingSource.CurrentChanged
        ' Keeps the property grid and the references list on the binding source's current field.
        ' With no current item, the references list is cleared.
        VariableViewPropertyGrid.SelectedObject = VariablesBindingSource.Current
        If VariablesBindingSource.Current IsNot Nothing Then
            ReferencesBindingSource.DataSource = CType(VariablesBindingSource.Current, FieldViewModel).References
        Else
            ReferencesBindingSource.DataSource = Nothing
        End If
    End Sub

    Private Sub PropViewDataGrid_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles PropViewDataGrid.CellLeave
        ' Any validation message on the row is cleared as soon as the user leaves one of its
        ' cells.
        Me.PropViewDataGrid.Rows(e.RowIndex).ErrorText = ""
    End Sub

    Private Sub GridViewDataGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles GridViewDataGrid.CellBeginEdit
        ' The first column of the grid view can never be edited in place.
        If e.ColumnIndex = 0 Then e.Cancel = True
    End Sub

    Private Sub GridViewDataGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridViewDataGrid.CellEndEdit
        ' The column index is passed first and the row index second, once the edit has ended.
        Me.UpdateGridViewCellStyle(e.ColumnIndex, e.RowIndex)
    End Sub
#End Region

#Region "Selection helper"
    Private Sub GridViewSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PropViewDataGrid.SelectionChanged, GridViewDataGrid.SelectionChanged
        ' The list is rebuilt from scratch on every change, so it mirrors whichever grid fired
        ' last. In cell-select mode a field is added once for each selected cell in its row, so it
        ' can appear more than once.
        ViewModel.SelectedFields.Clear()
        Dim gridView As DataGridView = CType(sender, DataGridView)

        If gridView.SelectionMode = DataGridViewSelectionMode.FullRowSelect Then
            For i = 0 To gridView.SelectedRows.Count - 1
                If gridView.SelectedRows(i).DataBoundItem IsNot Nothing Then
                    ViewModel.SelectedFields.Add(CType(gridView.SelectedRows(i).DataBoundItem, FieldViewModel))
                End If
            Next

        ElseIf gridView.SelectionMode = DataGridViewSelectionMode.CellSelect Then
            For i = 0 To gridView.SelectedCells.Count - 1
                If gridView.SelectedCells(i).OwningRow.DataBoundItem IsNot Nothing Then
                    ViewModel.SelectedFields.Add(CType(gridView.SelectedCells(i).OwningRow.DataBoundItem, FieldViewModel))
                End If
            Next
        End If

        ' Only the properties grid pushes its selection into the property grid, allowing several
        ' fields to be edited together.
        If gridView Is PropViewDataGrid Then
            VariableViewPropertyGrid.SelectedObjects = ViewModel.SelectedFields.ToArray()
        End If

        ' The delete commands are enabled only while at least one field is selected.
        If ViewModel.SelectedFields.Count > 0 Then
            Me.DeleteVariableToolStripMenuItem.Enabled = True
            Me.BindingNavigatorDeleteItem.Enabled = True
        Else
            Me.DeleteVariableToolStripMenuItem.Enabled = False
            Me.BindingNavigatorDeleteItem.Enabled = False
        End If
    End Sub
#End Region

#Region "Insert Variable"
    Private Sub InsertVariableBeforeHandler(ByVal sender As Object, ByVal e As System.EventArgs) Handles InsertVariableToolStripMenuItem.Click
        ' New variables default to alphanumeric type with length 16, inserted at the current
        ' position. When the list is empty Position is -1, so this handler passes -1 and the
        ' after-handler passes 0.
        InsertNewVariable(New FieldViewModel() With {.Type = Lorvilor.QualityWindow.Models.Constants.FieldType.ALPHANUMERIC, .Length = 16}, VariablesBindingSource.Position)
    End Sub

    Private Sub InsertVariableAfterHandler(ByVal sender As Object, ByVal e As System.EventArgs) Handles InsertVariableAfterToolStripMenuItem.Click
        InsertNewVariable(New FieldViewModel() With {.Type = Lorvilor.QualityWindow.Models.Constants.FieldType.ALPHANUMERIC, .Length = 16}, VariablesBindingSource.Position + 1)
    End Sub
#End Region

End Class
