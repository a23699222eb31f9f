' Dialog that lists the applications held by the shared AdminViewModel and lets the user activate,
' save or close the selected ones. The grid is bound through a binding source. OnLoad subscribes
' to ApplicationsChanged so the grid refreshes when the list changes, and OnFormClosed
' unsubscribes and detaches the source, so the long-lived view model keeps no reference to the
' closed form. Applications with unsaved changes show a leading asterisk in the first column.
Imports System.Collections.Specialized
Public Class ViewApplicationsDialog


    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Turning off column generation limits the grid to its predefined columns.
        ApplicationsDataGridView.AutoGenerateColumns = False
        ApplicationsBindingSource.DataSource = AdminViewModel.Instance.Applications
        ' Mono binds the columns only when the grid's data source is set, so it is set again now that
        ' the list is known.
        ApplicationsDataGridView.DataSource = Nothing
        ApplicationsDataGridView.DataSource = ApplicationsBindingSource
        AddHandler AdminViewModel.Instance.ApplicationsChanged, AddressOf OnApplicationsChanged
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        RemoveHandler AdminViewModel.Instance.ApplicationsChanged, AddressOf OnApplicationsChanged
        ApplicationsBindingSource.DataSource = Nothing
        MyBase.OnFormClosed(e)
    End Sub

    Private Sub ActivateButton_Click(sender As Object, e As EventArgs) Handles ActivateButton.Click
        If ApplicationsDataGridView.SelectedRows.Count = 0 Then Return
        ' With several rows selected, only the first is activated.
        Dim vm = CType(ApplicationsDataGridView.SelectedRows(0).DataBoundItem, ApplicationViewModel)
        AdminViewModel.Instance.CurrentApplication = vm
    End Sub

    ''' <summary>
    ''' Activate is enabled only for exactly one selected row. Save is turned off when nothing is
    ''' selected; otherwise it keeps its previous state unless a selected application has changes,
    ''' which turns it on.
    ''' </summary>
    Private Sub ApplicationsListView_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs)
        Select Case ApplicationsDataGridView.SelectedRows.Count
            Case 0
                ActivateButton.Enabled = False
                SaveButton.Enabled = False
                SelectAllButton.Enabled = False
                CloseItemsButton.Enabled = False
            Case 1
                ActivateButton.Enabled = True
                SelectAllButton.Enabled = True
                CloseItemsButton.Enabled = True
            Case Else
                ActivateButton.Enabled = False
                SelectAllButton.Enabled = True
                CloseItemsButton.Enabled = True
        End Select
        For Each row As DataGridViewRow In ApplicationsDataGridView.SelectedRows
            If CType(row.DataBoundItem, ApplicationViewModel).IsChanged Then
                SaveButton.Enabled = True
            End If
        Next
    End Sub

    Private Sub SelectAllButton_Click(sender As Object, e As EventArgs) Handles SelectAllButton.Click
        For Each row As DataGridViewRow In ApplicationsDataGridView.Rows
            row.Selected = True
        Next
    End Sub

    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click
        If ApplicationsDataGridView.SelectedRows.Count = 0 Then Return
        For Each row As DataGridViewRow In ApplicationsDataGridView.SelectedRows
            Dim viewModel = CType(row.DataBoundItem, ApplicationViewModel)
            If viewModel.IsChanged Then
                viewModel.Save(True)
                ' Repaints the first cell so CellFormatting runs again and the asterisk disappears
                ' after saving.
                ApplicationsDataGridView.InvalidateCell(row.Cells(0))
            End If
        Next
    End Sub

    Private Sub CloseItemsButton_Click(sender As Object, e As EventArgs) Handles CloseItemsButton.Click
        ' The selection is copied into a list first because each RemoveApplication can refresh the
        ' grid through OnApplicationsChanged and change the selected rows.
        Dim rows = ApplicationsDataGridView.SelectedRows.Cast(Of Object)().Select(Function(t) CType(t, DataGridViewRow))
        Dim items = rows.Select(Function(t) CType(t.DataBoundItem, ApplicationViewModel)).ToList()
        ' Applications are handled from the front of the list. No closes without saving, and
        ' Cancel stops, leaving the rest open.
        While items.Count > 0
            Dim app = items(0)
            If app.IsChanged Then
                Dim result = MessageBox.Show("Save changes to " & app.Title, "Save", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                If result = DialogResult.Cancel Then Exit While
                If result = DialogResult.Yes Then app.Save(True)
            End If
            AdminViewModel.Instance.RemoveApplication(app)
            items.Remove(app)
        End While

        ' The dialog closes only when every selected application was handled, not after a Cancel.
        If items.Count = 0 Then
            Close()
        End If
    End Sub

    Private Sub CloseAllButton_Click(sender As Object, e As EventArgs)
        For Each row As DataGridViewRow In ApplicationsDataGridView.Rows
            Dim viewModel = CType(row.DataBoundItem, ApplicationViewModel)
            If viewModel.IsChanged Then
                Dim result = MessageBox.Show("Save changes to " & viewModel.Title, "Save", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                ' Cancel stops here; applications handled before this one are already removed.
                If result = DialogResult.Cancel Then Return
                If result = DialogResult.Yes Then viewModel.Save(True)
            End If
            AdminViewModel.Instance.RemoveApplication(viewModel)
        Next
    End Sub

    Private Sub OnApplicationsChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        ' Passing False signals that the items changed, not the list's structure, so the grid
        ' reloads rows but keeps its columns.
        ApplicationsBindingSource.ResetBindings(False)
    End Sub

    Private Sub ApplicationsDataGridView_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles ApplicationsDataGridView.CellFormatting
        ' Row index -1 is the header row. An application titled "Plant" with unsaved changes shows
        ' as "*Plant".
        If e.RowIndex <> -1 AndAlso e.ColumnIndex = 0 AndAlso CType(ApplicationsDataGridView.Rows(e.RowIndex).DataBoundItem, ApplicationViewModel).IsChanged Then
            e.Value = "*" & e.Value
            e.FormattingApplied = True
        End If
    End Sub
End Class
