' Copies a chosen list of field view models into other application templates. On load it lists
' every open application except the current one, and more can be added from .QWT files. Apply
' disables the controls and starts a background worker that inserts clones of each variable into
' each listed app. The worker saves only apps that are not in the open-application list, and it
' reports each step to the progress bar and results box. When the worker completes, the controls
' are enabled again and any uncaught error is shown.
Imports System.ComponentModel

Public Class ExportVariablesDialog

    Private _SelectedVariables As IEnumerable(Of FieldViewModel)

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        LoadApps()

        ' With column generation off, only the columns defined in the designer appear.
        VariablesDataGridView.AutoGenerateColumns = False
        VariablesDataGridView.DataSource = VariablesBindingSource

        AppsDataGridView.AutoGenerateColumns = False
        AppsDataGridView.DataSource = AppsBindingSource
    End Sub

    Private Sub ApplyButton_Click(sender As Object, e As EventArgs) Handles ApplyButton.Click

        UpdateControlsEnabled(False)

        ProgressBar1.Minimum = 0
        ' The worker reports the number of finished apps, so the bar reaches this maximum with the
        ' final message.
        ProgressBar1.Maximum = AppsBindingSource.Count
        ProgressBar1.Value = 0

        SaveBackgroundWorker.RunWorkerAsync()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles CloseButton.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub AddAppButton_Click(sender As Object, e As EventArgs) Handles AddAppButton.Click
        Using f As New OpenFileDialog
            f.Title = "Choose Destination Application(s)"
            f.Filter = "Quality Window Applications |*.QWT"
            f.Multiselect = True
            f.RestoreDirectory = False

            If f.ShowDialog(Me) = DialogResult.OK Then
                LoadAppsFromFile(f.FileNames)
            End If
        End Using

    End Sub

    Property SelectedVariables As IEnumerable(Of FieldViewModel)
        Get
            ' Reads the list back from the binding source, so rows removed through
            ' RemoveVariableButton are left out of the export.
            Return CType(VariablesBindingSource.DataSource, IEnumerable(Of FieldViewModel))
        End Get
        Set(value As IEnumerable(Of FieldViewModel))
            VariablesBindingSource.DataSource = value
        End Set
    End Property

    Private Sub LoadApps()
        For Each app In AdminViewModel.Instance.Applications
            ' Uses a reference comparison, so the current application is never offered as a
            ' destination.
            If app IsNot AdminViewModel.Instance.CurrentApplication Then AppsBindingSource.Add(app)
        Next
    End Sub

    Private Sub LoadAppsFromFile(filenames As String())
        For Each file In filenames
            Dim vm As New ApplicationViewModel
            vm.Load(file)
            vm.Lock()
            AppsBindingSource.Add(vm)
        Next
    End Sub

    Private Sub ClearAppsButton_Click(sender As Object, e As EventArgs) Handles ClearAppsButton.Click
        AppsBindingSource.Clear()
    End Sub

    Private Sub RemoveAppButton_Click(sender As Object, e As EventArgs) Handles RemoveAppButton.Click
        AppsBindingSource.RemoveCurrent()
    End Sub

    Private Sub RemoveVariableButton_Click(sender As Object, e As EventArgs) Handles RemoveVariableButton.Click
        VariablesBindingSource.RemoveCurrent()
    End Sub

    Private Sub SaveBackgroundWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles SaveBackgroundWorker.DoWork
        Dim worker = CType(sender, BackgroundWorker)

        ' Ascending order keeps earlier inserts from shifting later targets. For example, with
        ' indexes 2 and 5, inserting at 2 first means the later insert at 5 still lands at final
        ' position 5.
        Dim variables = SelectedVariables.OrderBy(Function(v) v.Index).ToList

        Dim i As Integer = 0

        'Update
        For Each app As ApplicationViewModel In AppsBindingSource
            worker.ReportProgress(i, "Updating " & app.FileName)

            For Each var In variables

                ' Indexes past the last position are appended. For example, with 5 fields,
                ' index 4 is inserted at 4, but index 5 is added after the fifth field. (Appending at
                ' index 4 kept the clone's number 5, which the fifth field holds, and the save failed.)
                If var.Index < app.Fields.Count Then
                    worker.ReportProgress(i, "Inserting " & var.Name)
                    ' Each app gets its own clone rather than a shared instance.
                    app.Fields.Insert(var.Index, CType(var.Clone, FieldViewModel))
                Else
                    worker.ReportProgress(i, "Adding " & var.Name)
                    app.Fields.Add(CType(var.Clone, FieldViewModel))
                End If
            Next

            ' Open applications are changed only in memory here. A failed save is logged and the
            ' loop moves on to the next app.
            If Not AdminViewModel.Instance.Applications.Contains(app) Then
                Try
                    worker.ReportProgress(i, "Saving " & app.FileName)
                    app.Save(True)
                Catch ex As Exception
                    worker.ReportProgress(i, "Error: " & ex.Message)
                End Try
            End If

            i += 1
        Next

        worker.ReportProgress(i, "Export complete. Please open each template and review the changes.")
    End Sub

    Private Sub SaveBackgroundWorker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles SaveBackgroundWorker.ProgressChanged
        ' Set on the first progress report, which runs on the UI thread.
        If Not Me.UseWaitCursor Then Me.UseWaitCursor = True
        ' ProgressPercentage carries the count of finished apps rather than a percentage, and it
        ' never exceeds the maximum.
        ProgressBar1.Value = e.ProgressPercentage
        ResultsTextBox.AppendText(e.UserState.ToString & vbCrLf)
    End Sub

    Private Sub SaveBackgroundWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles SaveBackgroundWorker.RunWorkerCompleted
        Me.UseWaitCursor = False
        ' Only exceptions that escape DoWork arrive here, because save errors are caught and
        ' written to the results box.
        If e.Error IsNot Nothing Then MessageBox.Show(e.Error.Message)

        UpdateControlsEnabled(True)
    End Sub

    ''' <summary>
    ''' CloseButton is included so the dialog cannot be closed while the worker runs.
    ''' </summary>
    Private Sub UpdateControlsEnabled(value As Boolean)
        VariablesDataGridView.Enabled = value
        RemoveVariableButton.Enabled = value
        AppsDataGridView.Enabled = value
        AddAppButton.Enabled = value
        RemoveAppButton.Enabled = value
        ClearAppsButton.Enabled = value
        CloseButton.Enabled = value
        ApplyButton.Enabled = value
    End Sub
End Class
