Imports System.Windows.Forms
Imports QW.Logging

Public Class LogFileMissMatchBindPostProcessor
    Implements IApplicationBindPostProcessor

    Private ReadOnly _Logger As New QWLogger(GetType(LogFileMissMatchBindPostProcessor))

    Public Sub Process(viewModel As ApplicationViewModel) Implements IApplicationBindPostProcessor.Process
        If viewModel Is Nothing Then Return
        If String.IsNullOrEmpty(viewModel.LogFile) Then Return

        ' Sets the process-wide current directory to the schema's folder, so GetFullPath resolves
        ' a relative LogFile against that folder and PathRelative below is relative to it.
        Environment.CurrentDirectory = Lorvilor.QualityWindow.Models.ModelUtils.GetDirectoryNameOrRoot(viewModel.FileName)

        Dim expectedFullName = Utils.ChangeFileExtension(viewModel.FileName, ".LOG")
        Dim actualFullName = IO.Path.GetFullPath(viewModel.LogFile)
        ' Paths that differ only in letter case, such as "app.log" and "APP.LOG", count as a
        ' match, so nothing changes.
        If expectedFullName.Equals(actualFullName, StringComparison.OrdinalIgnoreCase) Then Return

        ' The model is repointed before any copying, so it names the expected path even if a later
        ' copy fails.
        viewModel.LogFile = Lorvilor.QualityWindow.Models.ModelUtils.PathRelative(Environment.CurrentDirectory, expectedFullName)
        MessageBox.Show(String.Format(My.Resources.Labels.TransactionLogChangedMessage, vbCrLf, actualFullName, expectedFullName), "QW6 Administrator", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Dim backupFileName As String = expectedFullName & ".bak"
        Dim errors = ""
        ' If the expected log is missing, the old log is copied there; if neither file exists,
        ' nothing is copied.
        If Not IO.File.Exists(expectedFullName) Then
            If IO.File.Exists(actualFullName) AndAlso Not TryCopyBackupFile(actualFullName, expectedFullName) Then
                errors = "Failed to copy the log file to the new location."
            End If
        Else
            ' Only the expected file exists, so it is kept and backed up.
            If Not IO.File.Exists(actualFullName) Then
                If Not TryCopyBackupFile(expectedFullName, backupFileName) Then
                    errors &= vbCrLf & "Failed to create a backup of the log file."
                End If
            Else
                ' Both files exist, so the user picks one. Choosing the old log backs up the
                ' expected file and then overwrites it. Choosing the expected file backs up the
                ' old log beside it. Any result other than OK copies nothing.
                Using dialog As New LogCopyDialog(actualFullName, expectedFullName, backupFileName)
                If dialog.ShowDialog(AdminViewModel.Instance.MainForm) = DialogResult.OK Then
                    If dialog.SelectedFile.Equals(actualFullName, StringComparison.OrdinalIgnoreCase) Then
                        If Not TryCopyBackupFile(expectedFullName, backupFileName) Then
                            errors &= vbCrLf & "Failed to create a backup of the log file."
                        End If
                        If Not TryCopyFile(actualFullName, expectedFullName) Then
                            errors &= vbCrLf & "Failed to copy the log file to the new location."
                        End If
                    Else
                        If Not TryCopyBackupFile(actualFullName, backupFileName) Then
                            errors &= vbCrLf & "Failed to create a backup of the log file."
                        End If
                    End If
                End If
                End Using
            End If
        End If
        If Not String.IsNullOrEmpty(errors) Then
            MessageBox.Show($"Errors occurred while fixing mismatched log file:{vbCrLf}{vbCrLf}{errors}{vbCrLf}{vbCrLf}See error log files for more information.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

    ''' <summary>
    ''' Never overwrites an existing file. While the target exists, "(i)" is appended after the name
    ''' part, so "APP.LOG.bak" becomes "APP.LOG(1).bak", then "APP.LOG(2).bak".
    ''' </summary>
    Private Function TryCopyBackupFile(source As String, destination As String) As Boolean
        Try
            Dim name As String = IO.Path.GetFileNameWithoutExtension(destination)
            Dim d As String = destination
            Dim i As Integer = 1
            While IO.File.Exists(d)
                d = destination.Replace(name, $"{name}({i})")
                i += 1
            End While
            IO.File.Copy(source, d, True)
            Return True
        Catch ex As Exception
            ' Failures are logged and returned as False so the caller can add a line to its error
            ' text.
            _Logger.LogError(ex, "Error attempting to copy file {src} to {destination}", source, destination)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike TryCopyBackupFile, this overwrites the destination in place.
    ''' </summary>
    Private Function TryCopyFile(source As String, destination As String) As Boolean
        Try
            IO.File.Copy(source, destination, True)
            Return True
        Catch ex As Exception
            _Logger.LogError(ex, "Error attempting to copy file {src} to {destination}", source, destination)
            Return False
        End Try
    End Function

End Class
