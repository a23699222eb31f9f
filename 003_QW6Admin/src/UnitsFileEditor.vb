' A Windows Forms user control for editing a list of unit items held by a UnitsViewModel, shown in
' a grid through UnitsBindingSource. Toolbar commands, drag-and-drop and search all act on the
' view model, then reset the binding position so the selection follows the new or moved row. Every
' ListChanged and PositionChanged event reruns UpdateView, which enables or disables the toolbar
' buttons from the item count and the selected position. Bind or BindDefault detaches the grid,
' builds a new view model, loads it and rebinds its InnerList. Model calls take full-list indexes
' (CurrentItemIndex), while the grid position (SelectedIndex) counts only rows passing the search
' filter.
Imports QW.Logging
Imports PELTENOR.UI.WinForms
Imports QW6Admin.BaseViewModel
Imports QW6COMSecurity

Public Class UnitsFileEditor
    Inherits UserControl
    ''' <summary>
    ''' Cell style for group heading rows. CellFormatting applies it to every cell of a row whose
    ''' first column is in square brackets.
    ''' </summary>
    Private _GroupStyle As DataGridViewCellStyle
    Private _viewModel As UnitsViewModel
    Private _clipboard As System.Windows.Forms.DataObject
    Private _selectedIndex As Integer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Extensions.UseCustomToolstripRenderer(UnitsBindingNavigator)
        ' Copied from the grid's default style so group rows differ from other rows only in
        ' background colour.
        _GroupStyle = New DataGridViewCellStyle(UnitsDataGridViewEx.DefaultCellStyle)
        _GroupStyle.BackColor = Color.AliceBlue
    End Sub

    ''' <summary>
    ''' Creates a view model on first access, so public calls made before Bind still have an
    ''' instance. That instance is not loaded until Bind or BindDefault runs.
    ''' </summary>
    Public ReadOnly Property ViewModel As UnitsViewModel
        Get
            If _viewModel Is Nothing Then
                InitViewModel()
            End If
            Return _viewModel
        End Get
    End Property

    ''' <summary>
    ''' The old view model's handler is removed before it is replaced, so the discarded instance can
    ''' no longer call back into this control. Any binding to the old InnerList is stale after this,
    ''' which is why Bind and BindDefault rebind straight after calling it.
    ''' </summary>
    Private Sub InitViewModel()
        If _viewModel IsNot Nothing Then
            RemoveHandler _viewModel.ViewModelStateChanged, AddressOf OnViewModelStateChanged
        End If

        _viewModel = New UnitsViewModel()

        AddHandler _viewModel.ViewModelStateChanged, AddressOf OnViewModelStateChanged
    End Sub

    Public Sub AddNew()
        ViewModel.AddNew()
    End Sub

    Public Sub AddNewItemBefore(index As Integer)
        ' The index is a full-list index. The new item takes that slot and the item that was there
        ' moves down one.
        ViewModel.InsertItem(index, New UnitItemViewModel)
    End Sub

    Public Sub AddNewItemAfter(index As Integer)
        ViewModel.InsertItem(index + 1, New UnitItemViewModel)
    End Sub
    Public Sub InsertItem(index As Integer, item As UnitItemViewModel)
        ViewModel.InsertItem(index, item)
    End Sub
    Public Sub InsertItemBefore(index As Integer, item As UnitItemViewModel)
        ViewModel.InsertItem(index, item)
    End Sub
    Public Sub InsertItemAfter(index As Integer, item As UnitItemViewModel)
        ViewModel.InsertItem(index + 1, item)
    End Sub

    Public Sub RemoveItem(item As UnitItemViewModel)
        ' Button2 (No) is the default, so pressing Enter on the prompt does not remove the item.
        Dim result = MessageBox.Show($"Are you sure you want to remove {item.Description}", "Confirm Remove", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

        If result = DialogResult.Yes Then
            ViewModel.RemoveItem(item)
        End If
    End Sub

    Public Sub RemoveItemAt(index As Integer)
        ' Goes through RemoveItem so the same confirmation is shown.
        RemoveItem(ViewModel.GetItemAt(index))
    End Sub

    Public Sub ClearItems()
        Dim result = MessageBox.Show($"Are you sure you want to clear all items?", "Confirm Clear", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

        If result = DialogResult.Yes Then
            ViewModel.ClearItems()
        End If
    End Sub

    Public Sub MoveItemUp(itemIndex As Integer)
        ' Binding is suspended so the grid does not react to the list while the item moves.
        ' Afterwards the position follows the item, e.g. itemIndex 3 moves to 2 and the position
        ' becomes 2.
        UnitsBindingSource.SuspendBinding()

        ' UpdateView disables Move Up on row 0, so itemIndex is normally at least 1 here.
        ViewModel.MoveItem(itemIndex, itemIndex - 1)
        UnitsBindingSource.ResumeBinding()

        ' When the item reaches row 0, button state is also recomputed directly and focus goes back
        ' to the grid.
        If itemIndex = 1 Then
            UnitsBindingSource.Position = 0
            UpdateView()
            UnitsDataGridViewEx.Select()
        Else
            UnitsBindingSource.Position = (itemIndex - 1)
        End If

    End Sub

    Public Sub MoveItemDown(itemIndex As Integer)
        UnitsBindingSource.SuspendBinding()
        ViewModel.MoveItem(itemIndex, itemIndex + 1)
        UnitsBindingSource.ResumeBinding()
        ' For example, itemIndex 2 moves to 3 and the position becomes 3, keeping the moved row
        ' selected.
        UnitsBindingSource.Position = (itemIndex + 1)

    End Sub

    Public Sub MoveItem(oldIndex As Integer, newIndex As Integer)
        UnitsBindingSource.SuspendBinding()
        ViewModel.MoveItem(oldIndex, newIndex)
        UnitsBindingSource.ResumeBinding()
    End Sub

    ''' <summary>
    ''' No return type is declared, so the result is Object, and callers convert it with CInt.
    ''' </summary>
    Public Function IndexOfItem(item As UnitItemViewModel)
        Return ViewModel.IndexOfItem(item)
    End Function

    Public Sub CopySelectedItem()
        ' Any cell edit in progress is cancelled first, so the copy holds the item's committed
        ' values.
        UnitsDataGridViewEx.CancelEdit()
        ' A clone is stored, so later edits to the row do not change what gets pasted.
        Clipboard.SetData(GetType(UnitItemViewModel), CType(UnitsBindingSource.Current, UnitItemViewModel).Clone)
        UpdateView()
    End Sub

    Public Sub PasteItem()
        UnitsDataGridViewEx.CancelEdit()

        ' The clipboard item is cloned again, so pasting twice gives two separate items. The paste
        ' goes in at the current item's full-list index, which places it before that item.
        InsertItem(CurrentItemIndex, CType(CType(Clipboard.GetData(GetType(UnitItemViewModel)), UnitItemViewModel).Clone, UnitItemViewModel))
        UpdateView()
    End Sub

    Public ReadOnly Property SelectedIndex As Integer
        Get
            ' A position in the bound list, which may be filtered. It is -1 when no row is
            ' current.
            Return UnitsBindingSource.Position
        End Get
    End Property

    ''' <summary>
    ''' The current row's place in the full units list. Under a search filter it differs from
    ''' SelectedIndex, the place in the filtered grid.
    ''' </summary>
    Private ReadOnly Property CurrentItemIndex As Integer
        Get
            Return CInt(IndexOfItem(CType(UnitsBindingSource.Current, UnitItemViewModel)))
        End Get
    End Property

    Private Sub UpdateView()

        ' There are three cases: no items disables everything, one item, or several items keyed on
        ' SelectedIndex. The block that follows then overrides the delete, copy and paste buttons
        ' based on whether a row is selected.
        If ViewModel.ItemCount = 0 Then
            MoveDownButtonEnabled = False
            MoveUpButtonEnabled = False
            NewItemAfterButtonEnabled = False
            NewItemBeforeButtonEnabled = False
            CopyItemButtonEnabled = False
            PasteItemButtonEnabled = False
            DeleteItemButtonEnabled = False
        ElseIf ViewModel.ItemCount = 1 Then
            DeleteItemButtonEnabled = True
            MoveDownButtonEnabled = False
            MoveUpButtonEnabled = False
            ' With a single item, SelectedIndex can only be 0 or -1.
            If SelectedIndex = 0 Then
                NewItemAfterButtonEnabled = True
                NewItemBeforeButtonEnabled = True
            Else
                NewItemAfterButtonEnabled = False
                NewItemBeforeButtonEnabled = False
            End If
        Else
            Select Case SelectedIndex
                Case -1 ' no items selected
                    MoveDownButtonEnabled = False
                    MoveUpButtonEnabled = False
                    NewItemAfterButtonEnabled = False
                    NewItemBeforeButtonEnabled = False
                    DeleteItemButtonEnabled = False
                ' On the first of several rows, only Move Up is off. Move Down is turned off later
                ' if this row is also the last.
                Case 0 ' first item
                    MoveDownButtonEnabled = True
                    MoveUpButtonEnabled = False
                    NewItemAfterButtonEnabled = True
                    NewItemBeforeButtonEnabled = True
                Case Else
                    MoveDownButtonEnabled = True
                    MoveUpButtonEnabled = True
                    NewItemAfterButtonEnabled = True
                    NewItemBeforeButtonEnabled = True
            End Select

        End If

        ' This runs after the branches above and overrides them. For example, one item with
        ' SelectedIndex -1 ends with Delete disabled, although it was enabled above.
        If SelectedIndex = -1 Then

            DeleteItemButtonEnabled = False
            CopyItemButtonEnabled = False
            PasteItemButtonEnabled = False
            DeleteItemButtonEnabled = False
        Else
            DeleteItemButtonEnabled = True
            CopyItemButtonEnabled = True
            ' Paste is enabled only once a copy has put a UnitItemViewModel into the control's
            ' private DataObject.
            If Clipboard.GetDataPresent(GetType(UnitItemViewModel)) Then
                PasteItemButtonEnabled = True
            Else
                PasteItemButtonEnabled = False
            End If

            ' Detects the last row. For example, with 5 items and SelectedIndex 4, 4 + 1 = 5, so
            ' Move Down is turned off.
            If SelectedIndex + 1 = ViewModel.ItemCount Then
                MoveDownButton.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False when a unit fails validation or the save throws; the message is shown here.
    ''' </summary>
    Public Function Save() As Boolean
        ' Holds the Index of the unit being validated when an exception occurs, so the catch can
        ' move the grid to the failing unit. If ViewModel.Save itself throws, it holds the last
        ' unit's Index.
        Dim index As Integer
        Try
            For Each unit As UnitItemViewModel In ViewModel
                index = unit.Index
                unit.Validate()
            Next

            ViewModel.Save()
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            UnitsBindingSource.Position = index
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Because this property is named Clipboard, it hides the Windows Forms Clipboard class inside
    ''' this class. Copy and paste therefore use this in-memory DataObject, created on first use,
    ''' and not the system clipboard.
    ''' </summary>
    Private ReadOnly Property Clipboard As DataObject
        Get
            If _clipboard Is Nothing Then
                _clipboard = New DataObject()
            End If
            Return _clipboard
        End Get
    End Property

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Loading is skipped in the designer. Turning AutoGenerateColumns off keeps only the
        ' columns defined for the grid.
        If Not Me.DesignMode Then
            UnitsDataGridViewEx.AutoGenerateColumns = False
            Bind()
        End If

    End Sub


    Private Sub BindingNavigatorAddNewItemBefore_Click(sender As Object, e As EventArgs) Handles BindingNavigatorAddNewItemBefore.Click
        ' The new item takes the current row's slot, and the position is set to that row index so
        ' the new item is the one selected.
        AddNewItemBefore(CurrentItemIndex)
        UnitsBindingSource.Position = SelectedIndex
    End Sub

    Private Sub BindingNavigatorAddNewItemAfter_Click(sender As Object, e As EventArgs) Handles BindingNavigatorAddNewItemAfter.Click
        AddNewItemAfter(CurrentItemIndex)
        ' The item is inserted below the current row, so moving the position down by one selects
        ' it.
        UnitsBindingSource.Position += 1
    End Sub

    Private Sub SaveToolStripButton_Click(sender As Object, e As EventArgs) Handles SaveToolStripButton.Click
        Save()
    End Sub


    Private Sub BindingNavigatorDeleteItem_Click(sender As Object, e As EventArgs) Handles BindingNavigatorDeleteItem.Click
        RemoveItem(CType(UnitsBindingSource.Current, UnitItemViewModel))
    End Sub

    Private Sub MoveUpButton_Click(sender As Object, e As EventArgs) Handles MoveUpButton.Click
        MoveItemUp(CurrentItemIndex)
    End Sub

    Private Sub MoveDownButton_Click(sender As Object, e As EventArgs) Handles MoveDownButton.Click
        MoveItemDown(CurrentItemIndex)
    End Sub

    Private Sub UnitsDataGridViewEx_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles UnitsDataGridViewEx.CellFormatting
        ' A RowIndex of -1 is the column header row.
        If e.RowIndex > -1 Then
            ' The grouping test reads column 0 of the row, whatever cell is being formatted. A
            ' value such as "[Length]" marks a group heading row.
            Dim value As String = CStr(UnitsDataGridViewEx.Item(0, e.RowIndex).Value)
            If Not String.IsNullOrEmpty(value) Then
                If value.StartsWith("[") AndAlso value.EndsWith("]") Then
                    e.CellStyle = _GroupStyle
                End If
            End If
        End If
    End Sub
    Private Sub UnitsDataGridViewEx_DragDrop(sender As Object, e As DragEventArgs) Handles UnitsDataGridViewEx.DragDrop
        If e.Effect = DragDropEffects.Move Then
            ' Only drag data stored as a List(Of DataGridViewRow) is treated as a row move.
            Dim rows As List(Of DataGridViewRow) = CType(e.Data.GetData(GetType(System.Collections.Generic.List(Of DataGridViewRow))), List(Of DataGridViewRow))
            ' Data from outside this grid, such as files, holds no rows to move.
            If rows Is Nothing Then Return
            Dim dropIndex As Integer = UnitsDataGridViewEx.InsertionMark.Index
            Dim newIndex As Integer = 0
            Dim oldIndex = 0
            Dim newUnits As List(Of UnitItemViewModel)
            If dropIndex <> -1 Then
                ' A mark shown after its row means the drop point is the following index.
                If UnitsDataGridViewEx.InsertionMark.AppearsAfterItem Then dropIndex += 1
                ' Rows are sorted by grid index, so the moved items keep their relative order no
                ' matter which order they were selected in.
                Dim newUnitsTuple = rows.Select(Function(row)
                                                    Return New With {row, .r = CType(row.DataBoundItem, UnitItemViewModel)}
                                                End Function).OrderBy(Function(t) t.row.Index)
                newUnits = (From t In newUnitsTuple Select t.r).ToList

                ' List-change events are switched off during the moves, so the grid is not
                ' refreshed once per move. ResetBindings refreshes it once afterwards.
                UnitsBindingSource.RaiseListChangedEvents = False

                For Each Item As UnitItemViewModel In newUnits
                    oldIndex = CInt(IndexOfItem(Item))
                    ' An item from above the drop point frees its slot, so it lands one index
                    ' before it.
                    newIndex = If(oldIndex < dropIndex, dropIndex - 1, dropIndex)

                    ' Example, dropping above: dropIndex 5 with items at 1 and 2. The first moves
                    ' from 1 to 4, shifting the second to 1. The second then moves from 1 to 4,
                    ' leaving the two at 3 and 4 in their original order.
                    If oldIndex <> newIndex Then
                        MoveItem(oldIndex, newIndex)
                        ' Example, dropping below: dropIndex 1 with items at 4 and 5. The first
                        ' moves from 4 to 1 and dropIndex becomes 2. The second moves from 5 to 2,
                        ' directly after the first.
                        If oldIndex > newIndex Then
                            dropIndex += 1
                        End If
                    End If
                Next
                UnitsBindingSource.RaiseListChangedEvents = True
                UnitsBindingSource.ResetBindings(False)
                ' The first moved item becomes current and every moved row is selected. Items
                ' hidden by the search filter return -1 and are skipped.
                For i = 0 To newUnits.Count - 1
                    If i = 0 Then
                        UnitsBindingSource.Position = UnitsBindingSource.IndexOf(newUnits(i))
                    End If
                    newIndex = UnitsBindingSource.IndexOf(newUnits(i))
                    If newIndex <> -1 Then
                        UnitsDataGridViewEx.Rows(newIndex).Selected = True
                    End If
                Next
            End If
        End If

    End Sub

    Private Sub UnitsDataGridViewEx_DragLeave(sender As Object, e As EventArgs) Handles UnitsDataGridViewEx.DragLeave
        ' Clears the insertion mark when the drag leaves the grid.
        UnitsDataGridViewEx.InsertionMark.Index = -1
    End Sub

    Private Sub UnitsDataGridViewEx_DragOver(sender As Object, e As DragEventArgs) Handles UnitsDataGridViewEx.DragOver
        Dim senderGrid As DataGridViewEx = CType(sender, DataGridViewEx)
        Dim p As Point = senderGrid.PointToClient(New Point(e.X, e.Y))

        ' NearestIndex returns -1 when no row is near. That sets the effect to None, which makes
        ' DragDrop ignore the drop.
        Dim index As Integer = senderGrid.InsertionMark.NearestIndex(p)
        If index > -1 Then
            Dim itemBounds As Rectangle = senderGrid.GetRowDisplayRectangle(index, False)
            ' The row's midpoint picks the side. For a row with Top 40 and Height 20, a Y above 50
            ' places the mark after the row.
            If p.Y > itemBounds.Top + (itemBounds.Height / 2) Then
                senderGrid.InsertionMark.AppearsAfterItem = True
            Else
                senderGrid.InsertionMark.AppearsAfterItem = False
            End If
        End If
        senderGrid.InsertionMark.Index = index
        If index = -1 Then
            e.Effect = DragDropEffects.None
        Else
            e.Effect = DragDropEffects.Move
        End If
    End Sub

    Private Sub UnitsDataGridViewEx_QueryContinueDrag(sender As Object, e As QueryContinueDragEventArgs) Handles UnitsDataGridViewEx.QueryContinueDrag
        If e.EscapePressed Then
            ' Pressing Escape during a drag cancels it.
            e.Action = DragAction.Cancel
        End If
    End Sub

    Private Sub UnitsDataGridViewEx_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles UnitsDataGridViewEx.CellDoubleClick
        If e.RowIndex <> -1 AndAlso e.ColumnIndex <> -1 Then
            ' Header cells (index -1) are ignored. BeginEdit(True) opens the cell with all its
            ' text selected.
            UnitsDataGridViewEx.BeginEdit(True)
        End If
    End Sub

    Private Sub OnViewModelChanged(sender As Object, e As EventArgs)
        SaveToolStripButton.Enabled = True
    End Sub


    Public Property CopyItemButtonEnabled As Boolean
        Get
            Return CopyToolStripButton.Enabled
        End Get
        Set(value As Boolean)
            CopyToolStripButton.Enabled = value
        End Set
    End Property

    Public Property DeleteItemButtonEnabled As Boolean
        Get
            Return BindingNavigatorDeleteItem.Enabled
        End Get
        Set(value As Boolean)
            BindingNavigatorDeleteItem.Enabled = value
        End Set
    End Property

    Public Property MoveDownButtonEnabled As Boolean
        Get
            Return MoveDownButton.Enabled
        End Get
        Set(value As Boolean)
            MoveDownButton.Enabled = value
        End Set
    End Property

    Public Property MoveUpButtonEnabled As Boolean
        Get
            Return MoveUpButton.Enabled
        End Get
        Set(value As Boolean)
            MoveUpButton.Enabled = value
        End Set
    End Property

    Public Property NewItemAfterButtonEnabled As Boolean
        Get
            Return BindingNavigatorAddNewItemAfter.Enabled
        End Get
        Set(value As Boolean)
            BindingNavigatorAddNewItemAfter.Enabled = value
        End Set
    End Property

    Public Property NewItemBeforeButtonEnabled As Boolean
        Get
            Return BindingNavigatorAddNewItemBefore.Enabled
        End Get
        Set(value As Boolean)
            BindingNavigatorAddNewItemBefore.Enabled = value
        End Set
    End Property

    Public Property PasteItemButtonEnabled As Boolean
        Get
            Return PasteToolStripButton.Enabled
        End Get
        Set(value As Boolean)
            PasteToolStripButton.Enabled = value
        End Set
    End Property

    Public Sub UnBind()
        ' Mono's grid ends the current row's edit while the emptied list clears its rows, and
        ' that throws unless no row is current.
        UnitsDataGridViewEx.CurrentCell = Nothing
        ' Clearing the data source empties the grid. Bind and BindDefault call this before
        ' replacing the view model.
        UnitsBindingSource.DataSource = Nothing
    End Sub

    Public Property NewItemButtonEnabled As Boolean
        Get
            Return BindingNavigatorAddNewItem.Enabled
        End Get
        Set(value As Boolean)
            BindingNavigatorAddNewItem.Enabled = value
        End Set
    End Property

    Private Sub CopyToolStripButton_Click(sender As Object, e As EventArgs) Handles CopyToolStripButton.Click
        CopySelectedItem()
    End Sub

    Private Sub PasteToolStripButton_Click(sender As Object, e As EventArgs) Handles PasteToolStripButton.Click
        PasteItem()
    End Sub

    Private Sub BindingNavigatorAddNewItem_Click(sender As Object, e As EventArgs) Handles BindingNavigatorAddNewItem.Click
        AddNew()
        UnitsBindingSource.MoveLast()

    End Sub
    ''' <summary>
    ''' Loads the stored units into a new view model. The grid binds through UnitsBindingSource, so
    ''' search can swap the list underneath without touching the grid.
    ''' </summary>
    Public Sub Bind()
        UnBind()
        InitViewModel()
        ViewModel.Load()
        UnitsBindingSource.DataSource = ViewModel.InnerList
        UnitsDataGridViewEx.DataSource = UnitsBindingSource
    End Sub

    ''' <summary>
    ''' Same as Bind, but loads the default units in place of the stored ones.
    ''' </summary>
    Public Sub BindDefault()
        UnBind()
        InitViewModel()
        ViewModel.LoadDefault()
        UnitsBindingSource.DataSource = ViewModel.InnerList
        UnitsDataGridViewEx.DataSource = UnitsBindingSource
    End Sub

    Public Function Close() As Boolean
        ' No prompt is shown when nothing has changed. False is returned on Cancel or when the
        ' save fails. No rejects the changes before closing.
        If ViewModel.IsChanged Then
            Dim result = MessageBox.Show("Save changes to units file before closing?", "Save Changes", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            If result = DialogResult.Yes Then
                Return Save()
            ElseIf result = DialogResult.No Then
                ViewModel.RejectChanges()
                Return True
            Else
                Return False
            End If
        End If

        Return True
    End Function

    Private Sub CloseButton_Click(sender As Object, e As EventArgs) Handles CloseButton.Click
        ' Only raises the event; the handler decides what happens. Close is a separate call, and
        ' it is the one that asks about unsaved changes.
        RaiseOnCloseButtonClicked()
    End Sub

    Public Event OnCloseButtonClicked(sender As Object, e As EventArgs)
    Protected Sub RaiseOnCloseButtonClicked()
        RaiseEvent OnCloseButtonClicked(Me, EventArgs.Empty)
    End Sub
    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click
        Save()
    End Sub

    Public Event OnSaveButtonClicked(sender As Object, e As EventArgs)
    Protected Sub RaiseOnSaveButtonClicked()
        RaiseEvent OnSaveButtonClicked(Me, EventArgs.Empty)
    End Sub


    Private Sub UndoToolStripButton_Click(sender As Object, e As EventArgs) Handles UndoToolStripButton.Click
        ' CanUndo is checked first, so a click with nothing to undo does nothing.
        If ViewModel.UndoEngine.CanUndo Then
            ViewModel.UndoEngine.Undo()
        End If
    End Sub

    Private Sub OnViewModelStateChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub SearchTextBox1_TextChanged(sender As Object, e As EventArgs) Handles SearchTextBox1.TextChanged
        ' The If handles Nothing, and the text is uppercased before it is passed to Filter. Empty
        ' text restores the full InnerList.
        Dim filterText As String = If(SearchTextBox1.Text, "").ToUpper
        UnitsBindingSource.SuspendBinding()

        If String.IsNullOrEmpty(filterText) Then
            UnitsBindingSource.DataSource = ViewModel.InnerList
        Else
            UnitsBindingSource.DataSource = ViewModel.InnerList.Filter(filterText)
        End If
        UnitsBindingSource.ResumeBinding()
    End Sub

    Private Sub UnitsBindingSource_ListChanged(sender As Object, e As ListChangedEventArgs) Handles UnitsBindingSource.ListChanged
        ' Any list change, including a filter swap or a reset after a drop, recomputes the toolbar
        ' buttons.
        UpdateView()
    End Sub

    Private Sub UnitsBindingSource_PositionChanged(sender As Object, e As EventArgs) Handles UnitsBindingSource.PositionChanged
        UpdateView()
    End Sub

    Private Sub ReloadToolStripButton_Click(sender As Object, e As EventArgs) Handles ReloadToolStripButton.Click
        ' Yes replaces the current list through BindDefault without the save prompt that Close
        ' shows.
        Dim result = MessageBox.Show($"Are you sure you want to replace all units of measure with the Quality Window default units of measure?", "Units of Measure", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
        If result = DialogResult.Yes Then
            BindDefault()
        End If

    End Sub

    Private Sub HelpToolStripButton_Click(sender As Object, e As EventArgs) Handles HelpToolStripButton.Click
        Process.Start("https://support.example/tutorials/managing-units-of-measure-2/")
    End Sub
End Class
