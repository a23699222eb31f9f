' After an application is bound, moves its document histories into audit logs by running
' MigrateDocumentHistoriesToAuditLogsCommand on the application's file name. The task gets five
' seconds to finish. If it is still running after that, a modal marquee progress dialog polls it
' and closes itself once the task completes, and the dialog is handed the same cancellation source
' the command's token came from. Failures are only logged, and a requested cancellation ends the
' method quietly.
Imports PELTENOR.Core.Features.AuditLogs.Commands
Imports QW.Logging

Public Class ReportDocumentsLogMigrationApplicationBindPostProcessor
	Implements IApplicationBindPostProcessor

	Private Shared ReadOnly _Logger As New QWLogger(GetType(ReportDocumentsLogMigrationApplicationBindPostProcessor))

	Public Sub Process(ByVal viewModel As ApplicationViewModel) Implements IApplicationBindPostProcessor.Process
		If viewModel Is Nothing Then Return

		Using cts As New Threading.CancellationTokenSource()
			Dim command As New MigrateDocumentHistoriesToAuditLogsCommand()

            Try
				Dim runTask = command.ExecuteAsync(viewModel.FileName, cts.Token)
				
				'Most commonly this will complete VERY quickly.  If so, let's just use that result
				'instead of blocking with a dialog that will disappear in like 2 frames.
				If Not runTask.Wait(TimeSpan.FromSeconds(5)) Then
				
				Using d As New ProgressDialog()
					d.ControlBox = False
					d.ProgressText = "Application logs are being migrated. Please wait."
					d.ProgressBar1.Style = ProgressBarStyle.Marquee
					d.ProgressBar1.MarqueeAnimationSpeed = 30
					' The dialog receives the same source whose token was passed to ExecuteAsync.
					d.CancellationSource = cts
                    d.Timer1.Interval = 100
                    ' Polls every 100 ms. Closing the dialog ends ShowDialog, and execution moves
                    ' on to read the result.
                    AddHandler d.Timer1.Tick, Sub(pSender, pEventArgs)
                                                  If runTask.IsCompleted Then d.Close()
                                              End Sub

					d.Timer1.Start()
                    Try
						d.ShowDialog(AdminViewModel.Instance.MainForm)
					Finally
						d.Timer1.Stop()
					End Try
                End Using
				End If
        
				' Blocks until the task ends. GetResult rethrows the task's own exception instead
				' of an AggregateException, so the catch filters below see
				' OperationCanceledException directly.
				Dim result = runTask.GetAwaiter().GetResult()

				' A result flagged as nothing to do is not logged even when Success is false.
				If Not result.Success AndAlso Not result.IsNothingToDo Then
					_Logger.LogError("[{name}] An error occurred while migrating report document logs. {message}", "ReportDocumentsLogMigrationApplicationBindPostProcessor", result.Message)
                End If
			Catch ex As OperationCanceledException When cts.IsCancellationRequested
			Catch ex As Exception
				_Logger.LogError(ex,"[{name}] An error occurred while migrating report document logs.", "ReportDocumentsLogMigrationApplicationBindPostProcessor")
			End Try
		End Using
	End Sub
End Class
