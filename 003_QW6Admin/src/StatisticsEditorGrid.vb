' A WinForms control for editing the shared statistics list. A binding source ties the grid to
' AdminViewModel.Instance.Stats.AllItems. Cell validation requires each abbreviation and
' description to be non-empty and unique. The toolbar saves accepted changes or reloads the
' defaults. Rows dropped onto the grid are moved to the insertion mark's position, keeping the
' relative order of the dragged rows.
Imports PELTENOR.UI.WinForms.DataGridUtils

Public Class StatisticsEditorGrid

    Private Sub StatisticsEditorGrid_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Columns come from the designer, so bound item properties must not add extra columns.
        Me.DataGridViewEx1.AutoGenerateColumns = False

        ' At design time the view model singleton and the drag handlers are left alone, so the
        ' designer only sees the empty grid.
        If Not Me.DesignMode Then
            StatisticsBindingSource.DataSource = AdminViewModel.Instance.Stats.AllItems

            AddHandler DataGridViewEx1.DragOver, AddressOf GridDragOver
            AddHandler DataGridViewEx1.DragLeave, AddressOf GridDragLeave
            AddHandler DataGridViewEx1.DragDrop, AddressOf GridDragDrop
            AddHandler DataGridViewEx1.QueryContinueDrag, AddressOf GridQueryContinueDrag
        End If
    End Sub

    Private Sub SaveToolStripButton_Click(sender As Object, e As EventArgs) Handles SaveToolStripButton.Click
        ' AndAlso short-circuits, so the pending cell edit is committed and changes are accepted
        ' only after every child control validates.
        If Me.ValidateChildren AndAlso DataGridViewEx1.EndEdit Then
            AdminViewModel.Instance.Stats.AcceptChanges()
        End If
    End Sub

    Private Sub LoadDefaultToolStripButton_Click(sender As System.Object, e As System.EventArgs) Handles LoadDefaultToolStripButton.Click

        ' Button2 (No) is the default, so pressing Enter does not wipe the current statistics.
        If MessageBox.Show("Are you sure you want to replace the current statistics with the default statistics?", _
                          "Rules", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) _
                              = Windows.Forms.DialogResult.Yes Then

            AdminViewModel.Instance.Stats.LoadDefault()
            ' The list contents were replaced in place, so the grid is refreshed; False means the
            ' item schema is unchanged.
            StatisticsBindingSource.ResetBindings(False)
        End If

    End Sub

#Region "Cell validation"
    Private Sub DataGridViewEx1_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewEx1.CellValidated
        ' Clears the row error left by a failed CellValidating once the cell passes.
        DataGridViewEx1.Rows(e.RowIndex).ErrorText = Nothing

    End Sub

    Private Sub DataGridViewEx1_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DataGridViewEx1.CellValidating
        Select Case e.ColumnIndex
            Case AbbreviationColumn.Index

                ' FormattedValue is the edited text before it is committed to the item.
                Dim value As String = e.FormattedValue.ToString()

                Try
                    ValidateAbbreviation(value)

                Catch ex As ApplicationException
                    ' Cancel the event and select the bad cell
                    e.Cancel = True
                    DataGridViewEx1.Rows(e.RowIndex).ErrorText = ex.Message

                End Try

            Case DescriptionColumn.Index
                Dim value As String = e.FormattedValue.ToString()

                Try
                    ValidateDescription(value)

                Catch ex As Exception
                    ' Cancel the event and select the bad cell
                    e.Cancel = True
                    DataGridViewEx1.Rows(e.RowIndex).ErrorText = ex.Message
                End Try

        End Select

    End Sub

    ''' <summary>
    ''' The current item of the binding source is treated as the edited row. A match found by
    ''' FindByName on that same row is allowed: for current ID 5, a match with ID 5 passes and a
    ''' match with ID 7 throws.
    ''' </summary>
    Private Sub ValidateAbbreviation(ByVal value As String)

        'Not allow duplicates
        Dim id As Integer = DirectCast(StatisticsBindingSource.Current, StatisticItemViewModel).ID

        If String.IsNullOrEmpty(value) Then
            Throw New ApplicationException("Value required for abbreviation.")
        End If

        Dim statDuplicate As StatisticItemViewModel = AdminViewModel.Instance.Stats.FindByName(value)

        If Not statDuplicate Is Nothing AndAlso statDuplicate.ID <> id Then
            Throw New ApplicationException(String.Format("A statistic with the abbreviation value {0} already exists.", value))
        End If

    End Sub

    ''' <summary>
    ''' Same rule as ValidateAbbreviation, but it looks up matches with FindByDescription.
    ''' </summary>
    Private Sub ValidateDescription(ByVal value As String)

        'Not allow duplicates
        Dim id As Integer = DirectCast(StatisticsBindingSource.Current, StatisticItemViewModel).ID

        If String.IsNullOrEmpty(value) Then
            Throw New ApplicationException("Value required for description.")
        End If

        Dim statDuplicate As StatisticItemViewModel = AdminViewModel.Instance.Stats.FindByDescription(value)

        If Not statDuplicate Is Nothing AndAlso statDuplicate.ID <> id Then
            Throw New ApplicationException(String.Format("A statistic with the description value {0} already exists.", value))
        End If

    End Sub

#End Region

#Region "Drag & Drop"

    Private Sub GridDragOver(sender As Object, e As DragEventArgs)

        ' Get the Grid object that the cursor is over.
        Dim grid As DataGridViewEx = DirectCast(sender, DataGridViewEx)
        ' Drag coordinates are in screen space and must be converted before hit-testing rows.
        Dim point As Point = grid.PointToClient(New Point(e.X, e.Y))

        ' Get row index corresponding to the cursor position.
        Dim index As Integer = grid.InsertionMark.NearestIndex(point)

        If index > -1 Then
            ' If the cursor is over the lower half of the row,
            '  set the AppearsAfterItem property to show the insertion
            ' mark after the item at the specified index.
            Dim r As Rectangle = grid.GetRowDisplayRectangle(index, False)
            ' Example: a row with Top 40 and Height 22 has its midpoint at 51, so a cursor at Y 55
            ' places the mark after the row.
            If point.Y > r.Top + (r.Height / 2) Then
                grid.InsertionMark.AppearsAfterItem = True
            Else
                grid.InsertionMark.AppearsAfterItem = False
            End If
        End If

        ' Set the insertion mark at the current zero-based index,
        ' according to the location of the cursor.
        grid.InsertionMark.Index = index

        ' Set the drop effect to indicate whether the control
        ' can accept a drop.
        If index = -1 Then

            ' No nearest row means the drop is refused, and GridDragDrop then does nothing.
            e.Effect = DragDropEffects.None
        Else
            e.Effect = DragDropEffects.Move

        End If

    End Sub

    Private Sub GridDragLeave(sender As Object, e As EventArgs)

        Dim grid As DataGridViewEx = DirectCast(sender, DataGridViewEx)
        ' Removes the insertion mark. Setting its index to -1 makes it
        ' invisible.
        grid.InsertionMark.Index = -1
    End Sub

    Private Sub GridDragDrop(sender As Object, e As DragEventArgs)
        Dim selectedRows As DataGridViewSelectedRowCollection

        If e.Effect = DragDropEffects.Move Then
            'Get the selected rows
            selectedRows = DirectCast(e.Data.GetData(GetType(DataGridViewSelectedRowCollection)), DataGridViewSelectedRowCollection)
            Dim index As Integer = Me.DataGridViewEx1.InsertionMark.Index

            Me.DataGridViewEx1.GetRowDisplayRectangle(index, True)

            Dim newIndex As Integer = 0
            Dim oldIndex As Integer = 0

            If index <> -1 Then
                ' Sorting by grid row index keeps the dragged rows in their on-screen order after
                ' the move.
                Dim selectedStats As List(Of StatisticItemViewModel) = (From row As DataGridViewRow In selectedRows
                                                                Let r As StatisticItemViewModel = DirectCast(row.DataBoundItem, StatisticItemViewModel)
                                                                Order By row.Index
                                                                Select r).ToList

                'NOTE: RaiseListChangeEvents can be problematic.  Turning off to prevent sync updates to the binding source and grid causing and NullReferenceException
                Me.StatisticsBindingSource.RaiseListChangedEvents = False
                For Each item In selectedStats
                    ' IndexOf on AllItems matches the binding source position because AllItems is
                    ' its data source.
                    oldIndex = AdminViewModel.Instance.Stats.AllItems.IndexOf(item)
                    ' Clamping sends a mark past the last row to the end. Remove plus Insert
                    ' leaves Count unchanged.
                    newIndex = Math.Min(index, Me.StatisticsBindingSource.Count - 1)
                    If oldIndex <> newIndex Then
                        Me.StatisticsBindingSource.RemoveAt(oldIndex)
                        Me.StatisticsBindingSource.Insert(newIndex, item)
                    End If
                    ' An item moved upward takes the target slot, so the next item must go one
                    ' slot lower. Example: in A B C D E, dropping D and E at 1 gives A D B C E,
                    ' then A D E B C. Items moved downward keep the index, because the removal
                    ' already shifts the slot.
                    If (oldIndex <> newIndex AndAlso oldIndex > newIndex) Then
                        index = index + 1
                    End If
                Next
                ' Events are restored and one reset redraws the grid after all the moves.
                Me.StatisticsBindingSource.RaiseListChangedEvents = True
                Me.StatisticsBindingSource.ResetBindings(False)
                'Reset the selection
                Dim listPosition As Integer

                For i As Integer = 0 To selectedStats.Count - 1
                    If i = 0 Then
                        ' The first moved item becomes the current row, which the validators read.
                        Me.StatisticsBindingSource.Position = Me.StatisticsBindingSource.IndexOf(selectedStats(i))

                    End If
                    listPosition = Me.StatisticsBindingSource.IndexOf(selectedStats(i))

                    If listPosition <> -1 Then

                        ' Each moved item is reselected at its new row so the selection follows
                        ' the drop.
                        Me.DataGridViewEx1.Rows(listPosition).Selected = True

                    End If

                Next
            End If

        End If

    End Sub

    ''' <summary>
    ''' Pressing Escape cancels the drag, and no drop is performed.
    ''' </summary>
    Private Sub GridQueryContinueDrag(sender As Object, e As QueryContinueDragEventArgs)
        ' Cancel the drag if the Escape key is pressed.
        If e.EscapePressed Then
            e.Action = DragAction.Cancel
        End If
    End Sub

#End Region

End Class
