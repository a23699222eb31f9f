''' <summary>
''' Adds row drag-and-drop and a per-row data list that follows the grid's rows. A left press on a
''' row records a drag box around the pointer. Moving outside that box with the button held starts a
''' Move drag of the pressed row, or of every selected row when multi-row drag is on. In multi-row
''' mode the base press is held back until release, so pressing does not change the selection before
''' a drag. While dragging over the first or last displayed row, the grid scrolls one visible row,
''' and the add and remove overrides keep row data entries matched to row positions.
''' </summary>
Public Class DataGridViewEx
    Inherits DataGridView

    Public Sub New()

        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。

    End Sub

#Region "行拖动"
    Private _AllowMultiRowDrag As Boolean = False

    Public Property AllowMultiRowDrag() As Boolean
        Get
            Return _AllowMultiRowDrag
        End Get
        Set(ByVal value As Boolean)
            _AllowMultiRowDrag = value
        End Set
    End Property

    ''' <summary>
    ''' Area the pointer must leave before a drag starts; Rectangle.Empty means no drag can start.
    ''' </summary>
    Private dragBoxFromMouseDown As Rectangle

    Private rowIndexFromMouseDown As Integer

    ''' <summary>
    ''' Saved left press, passed to the base handler on release in multi-row mode.
    ''' </summary>
    Private lastLeftMouseDownArgs As MouseEventArgs

    Protected Overrides Sub OnMouseDown(e As System.Windows.Forms.MouseEventArgs)
        If e.Button.HasFlag(MouseButtons.Left) Then
            rowIndexFromMouseDown = Me.HitTest(e.X, e.Y).RowIndex

            If rowIndexFromMouseDown <> -1 Then
                ' The box is the system drag size plus 4 pixels, centred on the press; a 4x4 drag
                ' size gives an 8x8 box starting at (X-4, Y-4).
                Dim dragSize As Size = New Size(SystemInformation.DragSize.Width + 4, SystemInformation.DragSize.Height + 4)
                dragBoxFromMouseDown = New Rectangle(New Point(CInt(e.X - (CDbl(dragSize.Width) / 2)), CInt(e.Y - (CDbl(dragSize.Height) / 2))), dragSize)

                lastLeftMouseDownArgs = e
                If AllowMultiRowDrag = True Then
                    ' Skips the base press so the selection stays as it is; OnMouseUp replays it.
                    Exit Sub
                End If
            Else
                ' A press on headers or empty space turns dragging off.
                dragBoxFromMouseDown = Rectangle.Empty
                lastLeftMouseDownArgs = Nothing
            End If
        End If

        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        If lastLeftMouseDownArgs IsNot Nothing AndAlso e.Button.HasFlag(MouseButtons.Left) AndAlso Me.AllowMultiRowDrag = True Then
            ' Replays the held press on release, so a click without a drag still selects as usual.
            MyBase.OnMouseDown(lastLeftMouseDownArgs)
        End If

        ' Cleared so a later move without a new press cannot start a drag.
        dragBoxFromMouseDown = Rectangle.Empty
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnMouseMove(e As System.Windows.Forms.MouseEventArgs)
        If lastLeftMouseDownArgs IsNot Nothing AndAlso e.Button.HasFlag(MouseButtons.Left) AndAlso dragBoxFromMouseDown <> Rectangle.Empty Then
            If Not (dragBoxFromMouseDown.Contains(e.X, e.Y)) Then
                If Me.AllowMultiRowDrag = True Then
                    Dim mouseDownRow As DataGridViewRow = Me.Rows(rowIndexFromMouseDown)
                    ' A pressed row that is not selected joins the selection; without Ctrl it
                    ' replaces the selection.
                    If mouseDownRow.Selected = False Then
                        If Control.ModifierKeys.HasFlag(Keys.Control) = False Then
                            Me.ClearSelection()
                        End If
                        mouseDownRow.Selected = True
                    End If

                    ' Multi-row mode sends a List(Of DataGridViewRow), while single-row mode sends
                    ' one DataGridViewRow, so drop targets must handle both.
                    Dim dragDroprows As List(Of DataGridViewRow) = New List(Of DataGridViewRow)(GetDragDropSelectedRows)
                    Me.DoDragDrop(dragDroprows, DragDropEffects.Move)
                Else
                    Dim mouseDownRow As DataGridViewRow = Me.Rows(rowIndexFromMouseDown)
                    Me.DoDragDrop(mouseDownRow, DragDropEffects.Move)
                End If
            End If
        End If

        MyBase.OnMouseMove(e)
    End Sub

    ''' <summary>
    ''' Copies SelectedRows in that collection's order; the list is empty when no row is selected.
    ''' </summary>
    Private Function GetDragDropSelectedRows() As IEnumerable(Of DataGridViewRow)
        Dim iList As List(Of DataGridViewRow) = New List(Of DataGridViewRow)()

        If Me.SelectedRows.Count > 0 Then
            For Each row As DataGridViewRow In Me.SelectedRows
                iList.Add(row)
            Next
        End If

        Return iList
    End Function

    Protected Overrides Sub OnDragOver(drgevent As DragEventArgs)
        Dim clpos As Point = New Point(drgevent.X, drgevent.Y)
        ' Drag event coordinates are in screen space and are converted to client space before the
        ' hit test.
        clpos = Me.PointToClient(clpos)
        Dim ht As DataGridView.HitTestInfo = Me.HitTest(clpos.X, clpos.Y)

        ' 添加行自动滚动
        If ht.Type = DataGridViewHitTestType.Cell Then
            ' Hovering the first displayed row, when it is not row 0, scrolls back to the nearest
            ' visible row before it, skipping hidden rows.
            If ht.RowIndex > 0 AndAlso ht.RowIndex = Me.Rows.GetFirstRow(DataGridViewElementStates.Displayed Or DataGridViewElementStates.Visible) Then
                Dim firstScollingRowIndex As Object = Me.FirstDisplayedScrollingRowIndex - 1

                While firstScollingRowIndex >= 0
                    If Me.Rows.Item(firstScollingRowIndex).Visible = False Then
                        firstScollingRowIndex -= 1
                        Continue While
                    End If

                    Me.FirstDisplayedScrollingRowIndex = firstScollingRowIndex
                    Exit While
                End While
            ElseIf ht.RowIndex < (Me.Rows.Count - 1) AndAlso ht.RowIndex = Me.Rows.GetLastRow(DataGridViewElementStates.Displayed Or DataGridViewElementStates.Visible) Then
                ' Hovering the last displayed row, when it is not the final row, scrolls forward
                ' past hidden rows.
                Dim firstScollingRowIndex As Object = Me.FirstDisplayedScrollingRowIndex + 1

                While firstScollingRowIndex < Me.Rows.Count
                    If Me.Rows.Item(firstScollingRowIndex).Visible = False Then
                        firstScollingRowIndex += 1
                        Continue While
                    End If

                    Me.FirstDisplayedScrollingRowIndex = firstScollingRowIndex
                    Exit While
                End While
            End If
        End If

        MyBase.OnDragOver(drgevent)
    End Sub

    Private _insertionMark As DataGridViewExInsertionMark

    Public ReadOnly Property InsertionMark As DataGridViewExInsertionMark
        Get
            ' Created on first access, after which the same instance is returned.
            If _insertionMark Is Nothing Then
                _insertionMark = New DataGridViewExInsertionMark(Me)
            End If

            Return _insertionMark
        End Get
    End Property

    Private _RowData As List(Of DataGridViewExRowData)

    ''' <summary>
    ''' Default property, so grid(i) gives the entry for row i; a bad index, or a grid with no rows
    ''' added yet, gives Nothing.
    ''' </summary>
    Default Public ReadOnly Property RowData(rowIndex As Integer) As DataGridViewExRowData
        Get
            If _RowData IsNot Nothing AndAlso rowIndex > -1 AndAlso rowIndex < _RowData.Count Then
                Return _RowData(rowIndex)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Protected Overrides Sub OnRowsAdded(e As System.Windows.Forms.DataGridViewRowsAddedEventArgs)
        If _RowData Is Nothing Then
            _RowData = New List(Of DataGridViewExRowData)
        End If

        For i As Integer = 0 To e.RowCount - 1
            ' Adding 2 rows at index 3 to 5 rows inserts entries 3 and 4, and the old entries 3
            ' and 4 move to 5 and 6.
            _RowData.Insert(e.RowIndex + i, New DataGridViewExRowData(Me, e.RowIndex + i))
        Next
        ' The row data after the new rows moves down with them.
        For i As Integer = e.RowIndex + e.RowCount To _RowData.Count - 1
            _RowData(i)._rowIndex = i
        Next

        ' The base event runs after the list is updated, so RowsAdded handlers can read the new
        ' rows' data.
        MyBase.OnRowsAdded(e)
    End Sub

    Protected Overrides Sub OnRowsRemoved(e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs)
        MyBase.OnRowsRemoved(e)

        If _RowData IsNot Nothing Then
            ' Removes the same range and renumbers later entries; removing 2 rows at 1 from 6
            ' leaves entries 1 to 3 renumbered.
            _RowData.RemoveRange(e.RowIndex, e.RowCount)
            For i As Integer = e.RowIndex To _RowData.Count - 1
                _RowData(i)._rowIndex = i
            Next
        End If
    End Sub

#End Region

End Class
