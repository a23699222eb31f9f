Imports System.ComponentModel

Public Class DirectoryFileEditor
    ''' <summary>
    ''' Consumers of this control can subscribe to this event to capture the ViewModel's StateChanged event.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Event ViewModelStateChanged(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Consumers of this control can subscribe to this event to capture the ViewModel's PropertyChanged event.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Event ViewModelPropertyChanged(sender As Object, e As PropertyChangedEventArgs)

    Private _ViewModel As DirectoryViewModel

    ''' <summary>
    ''' The event is re-raised with this control as sender, not the model.
    ''' </summary>
    Protected Sub OnViewModelStateChanged(sender As Object, e As EventArgs)
        RaiseEvent ViewModelStateChanged(Me, e)
    End Sub

    Protected Sub OnViewModelPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        RaiseEvent ViewModelPropertyChanged(Me, e)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' Only the columns from the designer are shown; properties of the item are not turned into
        ' columns.
        DirectoryItemsDataGridViewEx.AutoGenerateColumns = False
        ' No model is created while the control is being designed.
        If Not DesignMode Then
            CreateNew()
        End If
    End Sub

    Public Sub DataBind()
        ' Bind directory file items
        DirectoryBindingSource.DataSource = ViewModel.InnerList

        ' Tell bindingsource what property to show for view combo
        ' value selected by user from combo box will be saved to this property
        ViewNameDataColumn.DataPropertyName = "ViewName"
    End Sub

    Public ReadOnly Property ViewModel As DirectoryViewModel
        Get
            ' Ensure we always have something to talk to
            If _ViewModel Is Nothing Then
                ' The getter never returns Nothing; a model is created on first use.
                InitViewModel()
            End If
            Return _ViewModel
        End Get
    End Property

    Private Sub InitViewModel()
        ' The old list is detached before the model is replaced, so the grid stops showing it.
        DirectoryBindingSource.DataSource = Nothing

        ' Unhook from existing model
        If _ViewModel IsNot Nothing Then
            ' Unhooking the old model stops its events from still reaching this control's
            ' subscribers after the model is replaced.
            RemoveHandler _ViewModel.ViewModelStateChanged, AddressOf OnViewModelStateChanged
            RemoveHandler _ViewModel.PropertyChanged, AddressOf OnViewModelPropertyChanged
        End If

        ' Create and hookup to new model
        _ViewModel = New DirectoryViewModel()
        AddHandler _ViewModel.ViewModelStateChanged, AddressOf OnViewModelStateChanged
        AddHandler _ViewModel.PropertyChanged, AddressOf OnViewModelPropertyChanged
    End Sub

    Public Sub CreateNew()
        InitViewModel()
        InitBindings()
    End Sub

    Public Sub OpenExisting()
        Using dlg As New OpenFileDialog()
            dlg.Filter = "Directory Files |*.DIR;*.DIR6"
            dlg.Multiselect = False
            dlg.Title = "Open Directory File"
            dlg.ShowHelp = False
            dlg.ShowReadOnly = False
            dlg.DefaultExt = ".DIR"

            If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                ViewModel.FileName = dlg.FileName
                ViewModel.Open()
                ' The bindings are rebuilt after Open because DataBind reads ViewModel.InnerList
                ' again.
                InitBindings()
            End If
        End Using
    End Sub

    Public Sub Save()
        ' Only a new file asks for a location. An existing file is saved again to its current
        ' FileName.
        If ViewModel.IsNew Then
            Using dlg As New SaveFileDialog()

                dlg.Filter = "Directory Files |*.DIR;*.DIR6"
                dlg.OverwritePrompt = True
                dlg.RestoreDirectory = True
                dlg.SupportMultiDottedExtensions = False
                dlg.AddExtension = True
                dlg.AutoUpgradeEnabled = True
                dlg.CheckPathExists = True
                ' The caption is offered as the default file name.
                dlg.FileName = ViewModel.Caption
                dlg.DefaultExt = ".DIR"
                dlg.InitialDirectory = AdminViewModel.Instance.Settings.DefaultDataDirectory

                If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    ViewModel.FileName = dlg.FileName
                Else
                    ' On cancel, FileName stays as it was and nothing is saved.
                    Exit Sub
                End If
            End Using
        End If
        ViewModel.Save()
    End Sub

    ''' <summary>
    ''' Always asks for a location and then saves to the chosen file, including when the file is not
    ''' new.
    ''' </summary>
    Public Sub SaveAs()
        Using dlg As New SaveFileDialog()

            dlg.Filter = "Directory Files |*.DIR;*.DIR6"
            dlg.OverwritePrompt = True
            dlg.RestoreDirectory = True
            dlg.SupportMultiDottedExtensions = False
            dlg.AddExtension = True
            dlg.AutoUpgradeEnabled = True
            dlg.CheckPathExists = True
            dlg.DefaultExt = ".DIR"
            dlg.InitialDirectory = AdminViewModel.Instance.Settings.DefaultDataDirectory

            If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                ViewModel.FileName = dlg.FileName
            Else
                Exit Sub
            End If
        End Using
        ViewModel.Save()
    End Sub

    Private Sub AddFileButton_Click(sender As Object, e As EventArgs) Handles AddFileButton.Click
        Using dlg As New OpenFileDialog()
            dlg.Title = "Open"
            dlg.Multiselect = True
            dlg.Filter = "Quality Window Applications |*.QWT;*.QWT6"
            dlg.AutoUpgradeEnabled = True
            dlg.DefaultExt = ".QWT"
            dlg.InitialDirectory = AdminViewModel.Instance.Settings.DefaultDataDirectory

            If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                For Each fn In dlg.FileNames
                    ' Each file has its own Try, so a file that fails is reported and the rest are
                    ' still added.
                    Try
                        ViewModel.AddFile(fn)
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                    End Try
                Next
            End If
        End Using
    End Sub

    Private Sub RemoveFileButton_Click(sender As Object, e As EventArgs) Handles RemoveFileButton.Click
        If MessageBox.Show("Are you sure you want to remove the selected items?", "Confirm Remove", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            ViewModel.RemoveSelected()
        End If
    End Sub

    Private Sub MoveUpButton_Click(sender As Object, e As EventArgs) Handles MoveUpButton.Click
        ' With EditOnEnter a cell is usually in edit mode. Any uncommitted edit is dropped before
        ' the list is reordered.
        DirectoryItemsDataGridViewEx.CancelEdit()
        Dim selectedItem As DirectoryItemViewModel = CType(DirectoryBindingSource.Current, DirectoryItemViewModel)
        ' The first item cannot move up and the last cannot move down. Current is Nothing only
        ' when the list is empty, and these buttons are disabled then.
        If selectedItem.Index > 0 Then
            ViewModel.MoveItem(selectedItem.Index, selectedItem.Index - 1)
        End If
    End Sub

    Private Sub MoveDownButton_Click(sender As Object, e As EventArgs) Handles MoveDownButton.Click
        DirectoryItemsDataGridViewEx.CancelEdit()
        Dim selectedItem As DirectoryItemViewModel = CType(DirectoryBindingSource.Current, DirectoryItemViewModel)

        If selectedItem.Index < DirectoryBindingSource.Count - 1 Then
            ViewModel.MoveItem(selectedItem.Index, selectedItem.Index + 1)
        End If
    End Sub

    Private Sub InitBindings()
        DataBind()
        ' bind caption and listGrid.datasource
        CaptionTextBox.DataBindings.Clear()
        ' OnPropertyChanged writes Caption on every keystroke, so Save always sees the current
        ' text.
        CaptionTextBox.DataBindings.Add("Text", ViewModel, "Caption", False, DataSourceUpdateMode.OnPropertyChanged, "", "")
        DirectoryItemsDataGridViewEx.DataSource = DirectoryBindingSource
    End Sub

#Region "Folder Browsing"

    Private Function BrowseFolder() As String
        Dim folderpath = ""
        Using folderBrowser As New Windows.Forms.FolderBrowserDialog()
            folderBrowser.Description = "Add Application Folder"
            folderBrowser.RootFolder = Environment.SpecialFolder.MyComputer
            folderBrowser.ShowNewFolderButton = False
            If folderBrowser.ShowDialog(Me) = DialogResult.OK Then
                folderpath = folderBrowser.SelectedPath
            End If
        End Using
        ' Returns "" when the user does not confirm the dialog.
        Return folderpath
    End Function

#End Region

#Region "Row reordering via drag & drop"

    Private Sub DirectoryItemsDataGridViewEx_DragDrop(sender As Object, e As DragEventArgs) Handles DirectoryItemsDataGridViewEx.DragDrop
        ' Only process Move operations
        If Not e.Effect = DragDropEffects.Move Then
            Exit Sub
        End If
        ' Obtain list of selected rows from DataObject
        Dim selectedRows = CType(e.Data.GetData(GetType(List(Of DataGridViewRow))), List(Of DataGridViewRow))
        ' This grid drags one row at a time, and a single-row drag carries the row itself
        If selectedRows Is Nothing AndAlso e.Data.GetDataPresent(GetType(DataGridViewRow)) Then
            selectedRows = New List(Of DataGridViewRow) From {CType(e.Data.GetData(GetType(DataGridViewRow)), DataGridViewRow)}
        End If
        If selectedRows Is Nothing Then
            Exit Sub
        End If

        ' Get the index of the "insertion mark"
        Dim targetRowIndex As Integer = DirectoryItemsDataGridViewEx.InsertionMark.Index

        ' Get the DataGridViewRect of the "insertion mark" and add the height
        Dim dimension As Rectangle = DirectoryItemsDataGridViewEx.GetRowDisplayRectangle(targetRowIndex, True)
        Dim toIndexDGV As Integer = 0
        ' An index of -1 means the drop is not over any row. DragOver sets the effect to None in
        ' that case, so this check is a second guard.
        If targetRowIndex <> -1 Then
            ' A mark shown after its row means the drop point is the following index
            If DirectoryItemsDataGridViewEx.InsertionMark.AppearsAfterItem Then
                targetRowIndex = targetRowIndex + 1
            End If
            ' Populate a list of ViewModels for all rows to be moved, in row order
            Dim itemsToMove As List(Of DirectoryItemViewModel) = (From row In selectedRows Let item = CType(row.DataBoundItem, DirectoryItemViewModel) Order By row.Index Select item).ToList()
            ' turn off list changed notifications from bindingsource
            DirectoryBindingSource.RaiseListChangedEvents = False
            ' Loop through the list of ViewModels to be moved
            For Each item In itemsToMove
                ' get current index from ViewModel
                Dim fromIndexModel As Integer = ViewModel.IndexOfItem(item)
                ' an item from above the drop point frees its slot, so it lands one index before it
                toIndexDGV = If(fromIndexModel < targetRowIndex, targetRowIndex - 1, targetRowIndex)
                ' don't attempt any move if target index equals current index of ViewModel
                If fromIndexModel <> toIndexDGV Then
                    ' move the ViewModel
                    ViewModel.MoveItem(fromIndexModel, toIndexDGV)
                    ' if moving the item from below the current insert point to a lower index, bump the target index so the ordering is maintained
                    If fromIndexModel > toIndexDGV Then
                        ' Moving an item from below the mark to above it pushes the mark's row
                        ' down by one, so the next item lands after the one just placed. Example:
                        ' mark at 2 and rows 5 and 6 selected; row 5 moves to 2, the mark becomes
                        ' 3, and row 6 moves to 3, so the two keep their order.
                        targetRowIndex = targetRowIndex + 1
                    End If
                End If
            Next
            ' re-enable list changed notifications in bindingsource
            DirectoryBindingSource.RaiseListChangedEvents = True
            ' Let the BindingSource know that it must reset...
            DirectoryBindingSource.ResetBindings(False)
            ' update the selected rows to match current model item order
            For index = 0 To itemsToMove.Count - 1
                If index = 0 Then
                    ' The first moved item becomes Current, because the move, remove and duplicate
                    ' buttons act on DirectoryBindingSource.Current.
                    DirectoryBindingSource.Position = DirectoryBindingSource.IndexOf(itemsToMove(index))
                End If
                ' reselect modified rows
                toIndexDGV = DirectoryBindingSource.IndexOf(itemsToMove(index))
                ' IndexOf returns -1 for an item that is no longer in the list, and that row is
                ' skipped.
                If toIndexDGV <> -1 Then
                    DirectoryItemsDataGridViewEx.Rows(toIndexDGV).Selected = True
                End If
            Next
        End If
    End Sub

    Private Sub DirectoryItemsDataGridViewEx_DragLeave(sender As Object, e As EventArgs) Handles DirectoryItemsDataGridViewEx.DragLeave
        ' Remove the "insertion mark"
        DirectoryItemsDataGridViewEx.InsertionMark.Index = -1
    End Sub

    Private Sub DirectoryItemsDataGridViewEx_DragOver(sender As Object, e As DragEventArgs) Handles DirectoryItemsDataGridViewEx.DragOver
        Dim dg As DataGridViewEx = CType(sender, DataGridViewEx)
        ' Get the index of the item that the mouse is above
        Dim clientPoint As Point = dg.PointToClient(New Point(e.X, e.Y))
        Dim rowIndex As Integer = dg.InsertionMark.NearestIndex(clientPoint)

        ' test if the "insertion mark" needs to be above or below the item
        If rowIndex > -1 Then
            Dim itemBounds As Rectangle = dg.GetRowDisplayRectangle(rowIndex, False)
            ' The division here gives a fractional midpoint. Example: a row with Top 40 and Height
            ' 22 has its midpoint at 51, so a pointer at Y 52 puts the mark after that row.
            If clientPoint.Y > itemBounds.Top + itemBounds.Height / 2 Then
                dg.InsertionMark.AppearsAfterItem = True
            Else
                dg.InsertionMark.AppearsAfterItem = False
            End If
        End If

        ' Set the new Index of the "insertion mark"
        dg.InsertionMark.Index = rowIndex

        ' Determine if the DragDrop should be allowed
        If rowIndex > -1 Then
            ' Move is the only effect that DragDrop acts on. Any other effect makes the drop do
            ' nothing.
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub DirectoryItemsDataGridViewEx_QueryContinueDrag(sender As Object, e As QueryContinueDragEventArgs) Handles DirectoryItemsDataGridViewEx.QueryContinueDrag
        ' Cancel the drag with escape key
        If e.EscapePressed Then
            e.Action = DragAction.Cancel
        End If
    End Sub

#End Region

    Private Sub DirectoryBindingSource_ListChanged(sender As Object, e As ListChangedEventArgs) Handles DirectoryBindingSource.ListChanged
        If DirectoryBindingSource.Count = 0 Then
            RemoveFileButton.Enabled = False
            DuplicateButton.Enabled = False
            MoveUpButton.Enabled = False
            MoveDownButton.Enabled = False
        ElseIf DirectoryBindingSource.Count = 1 Then
            RemoveFileButton.Enabled = True
            DuplicateButton.Enabled = True
            MoveUpButton.Enabled = False
            MoveDownButton.Enabled = False
        Else
            DuplicateButton.Enabled = True
            RemoveFileButton.Enabled = True
            MoveUpButton.Enabled = True
            MoveDownButton.Enabled = True
        End If
        ' A change to the Selected checkbox overrides the count-based states above. When no rows
        ' are checked, all four buttons are disabled whatever the row count.
        If e.ListChangedType = ListChangedType.ItemChanged AndAlso e.PropertyDescriptor.Name.ToUpper.Equals("SELECTED") Then
            If ViewModel.SelectedCount > 0 Then
                RemoveFileButton.Enabled = True
                MoveUpButton.Enabled = True
                MoveDownButton.Enabled = True
                DuplicateButton.Enabled = True
            Else
                RemoveFileButton.Enabled = False
                MoveUpButton.Enabled = False
                MoveDownButton.Enabled = False
                DuplicateButton.Enabled = False
            End If
        End If
    End Sub

    Private Sub DuplicateButton_Click(sender As Object, e As EventArgs) Handles DuplicateButton.Click
        ' Only the file name is copied. The new entry gets whatever AddFile gives a new item, not
        ' the title, view or read-only flag of the source row.
        ViewModel.AddFile(CType(DirectoryBindingSource.Current, DirectoryItemViewModel).FileName)
        DirectoryBindingSource.MoveNext()
    End Sub

    Private Sub DirectoryItemsDataGridViewEx_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DirectoryItemsDataGridViewEx.DataError
        ' Prevent non-db threading problem when combo column removes items by leaving the combo with no selected item
        e.ThrowException = False
    End Sub

    Private Sub DirectoryItemsDataGridViewEx_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles DirectoryItemsDataGridViewEx.CellFormatting
        ' Prevent text boxes from being disabled upon current row changes
        e.FormattingApplied = True
    End Sub

    Private Sub DirectoryItemsDataGridViewEx_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles DirectoryItemsDataGridViewEx.DataBindingComplete
        ' bind the combo box cells for each row
        For ctr = 0 To DirectoryItemsDataGridViewEx.Rows.Count - 1
            ' Each row's View combo gets its own list, so this must run after every rebind.
            DataBindViewsCombo(ctr)
        Next
    End Sub

    ''' <summary>
    ''' The combo's choices come from the Views of the item bound to this row.
    ''' </summary>
    Private Sub DataBindViewsCombo(rowIndex As Integer)
        Dim viewComboIndex As Integer = ViewNameDataColumn.Index
        Dim cboCell As DataGridViewComboBoxCell
        ' get the combobox cell
        cboCell = CType(DirectoryItemsDataGridViewEx.Rows(rowIndex).Cells(viewComboIndex), DataGridViewComboBoxCell)
        Dim diVM = CType(DirectoryItemsDataGridViewEx.Rows(rowIndex).DataBoundItem, DirectoryItemViewModel)
        ' bind the combobox
        cboCell.DataSource = diVM.Views
    End Sub

    Private Sub AddFolderButton_Click(sender As Object, e As EventArgs) Handles AddFolderButton.Click
        ' Add matching files from a folder of the user's choice
        Dim folder As String = BrowseFolder()
        ' An empty string from BrowseFolder means the dialog was cancelled.
        If Not String.IsNullOrEmpty(folder) Then
            ' add wildcard for application extension
            folder = IO.Path.Combine(folder, "*.QWT?")
            ' The folder is passed to AddFile as a wildcard path rather than as a single file
            ' name.
            ViewModel.AddFile(folder)
        End If
    End Sub

End Class
