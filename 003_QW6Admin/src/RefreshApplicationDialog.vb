' Refreshes the currently selected application by running its Clean call on a background thread,
' with a progress display and the option to cancel. OK registers this form as the data service's
' progress handler, and progress callbacks come back through ProgressChanged. The single
' cancellation source field marks a refresh as running. While it is set, the Cancel button and
' window closing only request cancellation. The OK handler's Finally block then disposes the
' source, clears it and closes the dialog, leaving DialogResult as OK, Cancel or Abort.
Imports System.Threading
Imports Lorvilor.QualityWindow.Domain
Imports QW.Logging
Imports PELTENOR.UI.WinForms.Infrastructure
Imports Syncfusion.WinForms.Controls

Public Class RefreshApplicationDialog
    Inherits SfForm
    Implements INotifyProgress

    ''' <summary>
    ''' Set only while a refresh is running; the Cancel button, form closing and the OK handler all
    ''' check it.
    ''' </summary>
    Private _refreshCts As CancellationTokenSource
    Private ReadOnly _Logger As New QWLogger(GetType(RefreshApplicationDialog))

    Shared Sub New()
        ModuleInitializer.Initialize()
    End Sub

    Public Sub ProgressChanged(ByVal message As String, ByVal progressPercent As Integer) Implements INotifyProgress.ProgressChanged

        ' Marshal to UI thread if needed
        If InvokeRequired Then
            ' Invoke waits until the UI thread has applied the update, and the Exit Sub keeps the
            ' control updates below from running on the background thread.
            Invoke(New MethodInvoker(Sub() ProgressChanged(message, progressPercent)))
            Exit Sub
        End If

        PanelProgress.Visible = True
        LabelProgress.Text = message
        Progress.Value = progressPercent

        ' Repaints at once so the progress shows while the UI thread is otherwise busy.
        Me.Refresh()

    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If _refreshCts IsNot Nothing Then
            If Not _refreshCts.IsCancellationRequested Then
                _refreshCts.Cancel()
            End If

            ' Vetoes the close while work runs; the OK handler clears the field before calling
            ' Close, so that later close reaches the base handler.
            e.Cancel = True
            Return
        End If
        MyBase.OnFormClosing(e)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Without a selected application there is nothing to refresh, so the dialog closes during
        ' load.
        If AdminViewModel.Instance.CurrentApplication Is Nothing Then
            MessageBox.Show("This dialog requires an application to be selected.", "Refresh Application Error")
            Close()
            Exit Sub
        End If

        SourceTextBox.Text = AdminViewModel.Instance.CurrentApplication.FileName
        SourceTextBox.Enabled = False
        ModuleInitializer.SetFormRuntimeStyle(Me)
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        If _refreshCts IsNot Nothing Then
            If Not _refreshCts.IsCancellationRequested Then
                _refreshCts.Cancel()
            End If

            ' Leaves closing to the OK handler's Finally block once the background work has
            ' stopped.
            Exit Sub
        End If
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Async Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' --- Create CancellationTokenSource for this operation ---
        If _refreshCts Is Nothing Then
            _refreshCts = New CancellationTokenSource()
            Dim ct As CancellationToken = _refreshCts.Token

            ' Disable UI during the refresh (e.g., Buttons, Menus)
            Me.OK_Button.Enabled = False
            Me.Cancel_Button.Enabled = True
            UseWaitCursor = True

            ' The awaited call resumes on the UI thread, so the control and message box calls
            ' after it are valid.
            Try
                ' --- Run the refresh on a background thread ---
                AdminViewModel.Instance.DataService.RegisterProgressHandler(Me)
                ' Pass a cancellation token to the background operation
                Await Task.Run(Sub() AdminViewModel.Instance.CurrentApplication.Clean(ct), ct).ConfigureAwait(True)

                ' --- Final UI update ---
                ' (This runs back on the UI thread)
                AdminViewModel.Instance.DataService.UnregisterProgressHandler()


                DialogResult = DialogResult.OK
                MessageBox.Show("Application successfully refreshed.", "Refresh Application Completed", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Catch ex As OperationCanceledException

                ' Operation was cancelled by user
                AdminViewModel.Instance.DataService.UnregisterProgressHandler()

                _Logger.LogInfo("[{name}], Application refresh operation was cancelled by user.", "OK_Button_Click")
                MessageBox.Show("The application refresh operation was cancelled.", "Refresh Application Cancelled", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Cancel is reported separately from failure, which is marked Abort.
                DialogResult = DialogResult.Cancel

            Catch ex As Exception

                ' Handle all other errors
                AdminViewModel.Instance.DataService.UnregisterProgressHandler()

                _Logger.LogError(ex, "[{name}], Error refreshing application.", "OK_Button_Click")
                MessageBox.Show($"The following error occurred while refreshing the application:{vbCrLf}{vbCrLf}{ex.Message}", "Refresh Application Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                DialogResult = DialogResult.Abort

            Finally
                ' --- ALWAYS clean up and re-enable UI ---
                If _refreshCts IsNot Nothing Then
                    ' Must happen before Me.Close below, or OnFormClosing would still see a
                    ' running refresh and block the close.
                    _refreshCts.Dispose()
                    _refreshCts = Nothing
                End If
                Me.OK_Button.Enabled = True
                Me.Cancel_Button.Enabled = False
                UseWaitCursor = False

                ' Close the dialog
                Me.Close()
            End Try
        End If

    End Sub
End Class
