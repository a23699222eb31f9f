' Lets a user split statistic items between a hidden list and an ordered visible list, move items
' between the two, reorder the visible ones and save the result through a StatisticsViewModel. The
' two grids are never edited directly: every change goes to the view model's collections first,
' then Bind, BindHidden or BindVisible rebuilds the rows from them. Each grid row's index matches
' its item's position in the view model list, because filtering only hides rows and never leaves
' them out. Move buttons are switched on or off in the selection handler, and the click handlers
' depend on that check.
Option Explicit On

Public Class StatisticsEditor

    'Private props ...
    Private _viewModel As StatisticsViewModel

#Region " Overriden Methods "
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Rows are added by hand with Rows.Add, so virtual mode must stay off; full-row
        ' multi-selection is needed because the handlers read SelectedRows and move blocks of
        ' rows.
        VisibleItemsDataGridViewEx.VirtualMode = False
        HiddenItemsDataGridViewEx.VirtualMode = False
        VisibleItemsDataGridViewEx.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        HiddenItemsDataGridViewEx.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        VisibleItemsDataGridViewEx.MultiSelect = True
        HiddenItemsDataGridViewEx.MultiSelect = True

        ' Skips loading data while the control is hosted in the designer.
        If Not Me.DesignMode Then
            LoadStats()
        End If
    End Sub


#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Exceptions from AcceptChanges are logged and not rethrown, so the caller gets no sign that
    ''' saving failed.
    ''' </summary>
    Public Sub Save()
        Try
            ViewModel.AcceptChanges()
        Catch ex As Exception
            AdminViewModel.Instance.DataService.LogException(ex)

        End Try
    End Sub


#End Region
#Region " Private Methods "
    Private Sub Bind()
        BindHidden()
        BindVisible()
    End Sub

    Private Sub UnBind()
        VisibleItemsDataGridViewEx.Rows.Clear()
        HiddenItemsDataGridViewEx.Rows.Clear()
        ' Clearing the filters here means the following Bind shows every row; if a filter held
        ' text, the TextChanged handlers also rebind at this point.
        FilterHiddenTextBox.Text = ""
        FilterVisibleTextBox.Text = ""
    End Sub

    Private Sub BindHidden()
        Dim idx As Integer, item As StatisticItemViewModel

        HiddenItemsDataGridViewEx.Rows.Clear()

        For Each item In ViewModel.HiddenItems
            ' The ID goes in the first cell, which AddButton_Click and RemoveButton_Click read
            ' back to find the item.
            idx = HiddenItemsDataGridViewEx.Rows.Add(item.ID, item.Description, item.Abbreviation)
            ' Rows that fail the filter are hidden but kept, so row indexes still match positions
            ' in HiddenItems.
            HiddenItemsDataGridViewEx.Rows(idx).Visible = FilterItem(item, FilterHiddenTextBox.Text)

        Next
    End Sub

    Private Sub BindVisible()
        Dim idx As Integer, item As StatisticItemViewModel

        VisibleItemsDataGridViewEx.Rows.Clear()

        For Each item In ViewModel.VisibleItems
            idx = VisibleItemsDataGridViewEx.Rows.Add(item.ID, item.Description, item.Abbreviation)
            VisibleItemsDataGridViewEx.Rows(idx).Visible = FilterItem(item, FilterVisibleTextBox.Text)
        Next
    End Sub

    ''' <summary>
    ''' Clears the grids and filters, reloads the view model, then rebuilds both grids;
    ''' LoadDefaultStats follows the same order.
    ''' </summary>
    Private Sub LoadStats()
        UnBind()
        ViewModel.Load()
        Bind()
    End Sub

    Private Sub LoadDefaultStats()
        UnBind()
        ViewModel.LoadDefault()
        Bind()
    End Sub

    Public ReadOnly Property ViewModel() As StatisticsViewModel
        Get
            If _viewModel Is Nothing Then
                _viewModel = New StatisticsViewModel
            End If

            Return _viewModel
        End Get
    End Property

    ''' <summary>
    ''' Case-insensitive substring match on Description or Abbreviation; an empty or null filter
    ''' matches everything. For example, the filter "kg" matches an abbreviation of "KG".
    ''' </summary>
    Private Function FilterItem(ByVal item As StatisticItemViewModel, ByVal filterText As String) As Boolean
        If String.IsNullOrEmpty(filterText) Then
            FilterItem = True
            Return FilterItem
        End If

        If item.Description.IndexOf(filterText, StringComparison.InvariantCultureIgnoreCase) >= 0 Then
            FilterItem = True
            Return FilterItem
        End If

        If item.Abbreviation.IndexOf(filterText, StringComparison.InvariantCultureIgnoreCase) >= 0 Then
            FilterItem = True
            Return FilterItem
        End If

        FilterItem = False
    End Function

#End Region
#Region " Private Form Events "
    Private Sub FilterHiddenTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterHiddenTextBox.TextChanged
        BindHidden()
    End Sub

    Private Sub FilterVisibleTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterVisibleTextBox.TextChanged
        BindVisible()
    End Sub

    ''' <summary>
    ''' Both move buttons stay enabled only for a contiguous block of selected rows that is not at
    ''' the edge.
    ''' </summary>
    Private Sub VisibleItemsDataGridViewEx_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VisibleItemsDataGridViewEx.SelectionChanged
        If VisibleItemsDataGridViewEx.SelectedRows.Count = 0 Then
            MoveUpButton.Enabled = False
            MoveDownButton.Enabled = False
            Exit Sub
        End If

        Dim orderedRows = From t As DataGridViewRow In VisibleItemsDataGridViewEx.SelectedRows Order By t.Index Select t

        ' Each pair of neighbouring selected rows must be exactly one index apart. A selection of
        ' rows 2, 3 and 5 fails at the 5/3 pair, which disables both buttons.
        For cnt As Integer = orderedRows.Count - 1 To 1 Step -1
            If orderedRows(cnt).Index - orderedRows(cnt - 1).Index <> 1 Then
                MoveUpButton.Enabled = False
                MoveDownButton.Enabled = False
                Exit Sub
            End If
        Next

        ' The edge is the first or last row that is not hidden by the filter, not the first or
        ' last row overall.
        If orderedRows.First.Index = VisibleItemsDataGridViewEx.Rows.GetFirstRow(DataGridViewElementStates.Visible) Then
            MoveUpButton.Enabled = False
        Else
            MoveUpButton.Enabled = True
        End If

        If orderedRows.Last.Index = VisibleItemsDataGridViewEx.Rows.GetLastRow(DataGridViewElementStates.Visible) Then
            MoveDownButton.Enabled = False
        Else
            MoveDownButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Relies on the selection handler having allowed only a contiguous block that is not at the
    ''' top.
    ''' </summary>
    Private Sub MoveUpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveUpButton.Click
        Dim tempItem As StatisticItemViewModel
        Dim startIndex = -1
        Dim endIndex = -1

        With VisibleItemsDataGridViewEx
            If .SelectedRows.Count > 0 Then
                startIndex = .SelectedRows(0).Index
                endIndex = .SelectedRows(.SelectedRows.Count - 1).Index
                ' SelectedRows order depends on how the user selected, so the two ends are put in
                ' ascending order first.
                If startIndex > endIndex Then
                    Utils.Swap(startIndex, endIndex)
                End If

                ' Moves the item above the block to just below it. For rows 3–5, the item at 2 is
                ' removed, the block shifts to 2–4, and the item is inserted at 5.
                tempItem = ViewModel.VisibleItems(startIndex - 1)
                ViewModel.VisibleItems.RemoveAt(startIndex - 1)
                ViewModel.VisibleItems.Insert(endIndex, tempItem)

                BindVisible()

                ' After rebinding, the block is reselected one row higher, for example 2–4.
                startIndex -= 1
                endIndex -= 1
                .ClearSelection()
                For cnt As Integer = startIndex To endIndex
                    .Rows(cnt).Selected = True
                Next
            End If
        End With

    End Sub

    ''' <summary>
    ''' Mirror of MoveUp: the item below the block moves above it. For rows 3–5, the item at 6 is
    ''' inserted at 3 and the block is reselected as 4–6.
    ''' </summary>
    Private Sub MoveDownButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveDownButton.Click
        Dim tempItem As StatisticItemViewModel
        Dim startIndex = -1
        Dim endIndex = -1

        With VisibleItemsDataGridViewEx
            If .SelectedRows.Count > 0 Then
                startIndex = .SelectedRows(0).Index
                endIndex = .SelectedRows(.SelectedRows.Count - 1).Index
                If startIndex > endIndex Then
                    Utils.Swap(startIndex, endIndex)
                End If

                tempItem = ViewModel.VisibleItems(endIndex + 1)
                ViewModel.VisibleItems.RemoveAt(endIndex + 1)
                ViewModel.VisibleItems.Insert(startIndex, tempItem)

                BindVisible()

                startIndex += 1
                endIndex += 1
                .ClearSelection()
                For cnt As Integer = startIndex To endIndex
                    .Rows(cnt).Selected = True
                Next
            End If
        End With
    End Sub

    Private Sub LoadButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadButton.Click
        LoadStats()
    End Sub

    Private Sub AddButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddButton.Click
        ' Only selected rows that the filter shows are taken, in grid order. IDs are copied into
        ' an array before the view model changes underneath the grid.
        Dim orderedRows As IEnumerable(Of Integer) = (From t As DataGridViewRow In HiddenItemsDataGridViewEx.SelectedRows Where t.Visible Order By t.Index Select Convert.ToInt32(t.Cells(0).Value)).ToArray()
        Dim item As StatisticItemViewModel

        For Each id In orderedRows
            item = ViewModel.FindByID(id)
            ViewModel.MakeVisible(item)
        Next

        ' Selection is cleared before the rebuild because the rows are about to be replaced.
        HiddenItemsDataGridViewEx.ClearSelection()
        Bind()
    End Sub

    Private Sub RemoveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveButton.Click
        ' Same as AddButton_Click, but moves the selected visible items back to the hidden list.
        Dim orderedRows As IEnumerable(Of Integer) = (From t As DataGridViewRow In VisibleItemsDataGridViewEx.SelectedRows Where t.Visible Order By t.Index Select Convert.ToInt32(t.Cells(0).Value)).ToArray()
        Dim item As StatisticItemViewModel

        For Each id In orderedRows
            item = ViewModel.FindByID(id)
            ViewModel.MakeHidden(item)
        Next

        VisibleItemsDataGridViewEx.ClearSelection()
        Bind()
    End Sub

    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        ' Unlike Save, exceptions from AcceptChanges are not caught here.
        ViewModel.AcceptChanges()
    End Sub

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        ' The host decides what closing means; this control only raises the event.
        RaiseOnCloseButtonClicked()

    End Sub

    Private Sub LoadDefaultButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadDefaultButton.Click
        LoadDefaultStats()
    End Sub
#End Region
#Region "Event OnCloseButtonClicked"

    Public Event OnCloseButtonClicked(sender As Object, e As EventArgs)

    Protected Sub RaiseOnCloseButtonClicked()
        RaiseEvent OnCloseButtonClicked(Me, EventArgs.Empty)
    End Sub
#End Region

End Class
