' Collects a source folder, a destination folder and a keep-last period, keeps them in the
' Configuration singleton, and runs a batch archive job on a background worker. For each matching
' template in the source folder, the worker writes a job file and runs an external utility on it,
' one at a time. Settings are loaded on load and saved on closing and before each run, so the
' worker reads Configuration.Instance rather than the controls. Progress and completion come back
' through the BackgroundWorker events, which also re-enable the input panel.
Imports System.ComponentModel

Public Class Form1

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        KeepLastComboBox.Items.AddRange(New String() {"Days", "Hours", "Minutes", "Seconds", "Weeks", "Months", "Quarters", "Years"})

        Me.Text = Application.ProductName

        Configuration.Instance.Load()

        Me.SourcePathTextBox.Text = Configuration.Instance.SourcePath
        Me.DestinationTextBox.Text = Configuration.Instance.DestinationPath
        Me.KeepLastTextBox.Text = Configuration.Instance.KeepLast

        ' FindString matches by prefix and returns -1 when no item matches, so an unknown saved
        ' type leaves nothing selected.
        Me.KeepLastComboBox.SelectedIndex = KeepLastComboBox.FindString(Configuration.Instance.KeepLastType)
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        Me.SaveConfig()
        MyBase.OnFormClosing(e)
    End Sub

    Private Sub SaveConfig()
        Configuration.Instance.SourcePath = Me.SourcePathTextBox.Text
        Configuration.Instance.DestinationPath = Me.DestinationTextBox.Text
        Configuration.Instance.KeepLast = Me.KeepLastTextBox.Text
        Configuration.Instance.KeepLastType = Me.KeepLastComboBox.SelectedItem

        Configuration.Instance.Save()
    End Sub

    Private Sub BrowseSourceButton_Click(sender As Object, e As EventArgs) Handles BrowseSourceButton.Click

        Using F As New FolderBrowserDialog()
            F.ShowNewFolderButton = False
            F.RootFolder = Environment.SpecialFolder.Desktop
            If F.ShowDialog(Me) = DialogResult.OK Then
                Me.SourcePathTextBox.Text = F.SelectedPath

                ' A destination is filled in only when empty, e.g. source C:\Data gives
                ' C:\Data\QWArchive.
                If Me.DestinationTextBox.Text = "" Then
                    Me.DestinationTextBox.Text = System.IO.Path.Combine(Me.SourcePathTextBox.Text, "QWArchive")
                End If

            End If
        End Using

    End Sub

    Private Sub BrowseDestinationButton_Click(sender As Object, e As EventArgs) Handles BrowseDestinationButton.Click

        Using F As New FolderBrowserDialog()
            F.ShowNewFolderButton = True
            F.RootFolder = Environment.SpecialFolder.Desktop
            If F.ShowDialog(Me) = DialogResult.OK Then
                Me.DestinationTextBox.Text = F.SelectedPath
            End If
        End Using

    End Sub

    Private Sub KeepLastTextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles KeepLastTextBox.KeyPress

        ' Backspace (8) passes through; any other key outside '0' (48) to '9' (57) is marked
        ' handled so it is not inserted.
        If Asc(e.KeyChar) <> 8 Then
            If Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57 Then
                e.Handled = True
            End If
        End If

    End Sub

    Private Sub ExecuteButton_Click(sender As Object, e As EventArgs) Handles ExecuteButton.Click

        ' Saving first matters because DoWork reads the settings from Configuration.Instance, not
        ' from the controls.
        Me.SaveConfig()

        ' The panel stays disabled until RunWorkerCompleted, so the user cannot start a second run
        ' while the worker is busy.
        Me.Panel1.Enabled = False
        Me.BW.RunWorkerAsync()

    End Sub

    Private Sub BW_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BW.DoWork

        Dim BW As BackgroundWorker = DirectCast(sender, System.ComponentModel.BackgroundWorker)

        Dim Utility As String = System.IO.Path.Combine(Application.StartupPath, "QW6Utilities.exe")
        Dim JobFile As String = System.IO.Path.Combine(Configuration.Instance.SourcePath, "QWMOVE.MOV")
        If System.IO.Directory.Exists(Configuration.Instance.DestinationPath) = False Then
            System.IO.Directory.CreateDirectory(Configuration.Instance.DestinationPath)
        End If

        ' The pattern picks files whose extension starts with QWT.
        Dim TemplatesToMove() As String = System.IO.Directory.GetFiles(Configuration.Instance.SourcePath, "*.QWT?")
        Dim FilesProcessed As Integer

        For Each Template As String In TemplatesToMove

            If BW.CancellationPending Then
                e.Cancel = True
                Exit For
            End If

            FilesProcessed += 1
            ' Division here is floating point, then converted to an integer percentage: 1 of 3
            ' gives 33.33, reported as 33.
            BW.ReportProgress((FilesProcessed / TemplatesToMove.Length) * 100, FilesProcessed & " of " & TemplatesToMove.Length & "; " & Template)

            ' FileMode.Create overwrites the one job file each pass, and closing it before the
            ' utility starts ensures the text is flushed.
            Using FS As New System.IO.FileStream(JobFile, IO.FileMode.Create)
                Using SW As New System.IO.StreamWriter(FS)
                    SW.WriteLine("[QWMOVE]")
                    SW.WriteLine("TEMPLATE = " & Template)
                    SW.WriteLine("VIEW = {0}:{1}", Configuration.Instance.KeepLastType, Configuration.Instance.KeepLast)
                    ' The archive name inserts the current date, so Sales.QWT1 becomes Sales_ plus
                    ' yyyy-MM-dd plus .QWT1 in the destination folder.
                    SW.WriteLine("ARCHIVE = {0}\{1}", Configuration.Instance.DestinationPath, System.IO.Path.GetFileNameWithoutExtension(Template) & "_" & Date.Now.ToString("yyyy-MM-dd") & System.IO.Path.GetExtension(Template))
                    SW.WriteLine("KEEPSELECTED = TRUE")
                    SW.WriteLine("ACTION = 0")
                End Using
            End Using

            ' Waiting for exit keeps runs sequential, so the shared job file is not rewritten
            ' while the utility is still reading it.
            Using Process As System.Diagnostics.Process = System.Diagnostics.Process.Start(Utility, "MOVE """ & JobFile & """")
                Process.WaitForExit()
            End Using

        Next

        If Not e.Cancel Then
            BW.ReportProgress(100, "Complete.")
        End If
    End Sub

    Private Sub BW_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BW.RunWorkerCompleted
        Me.Panel1.Enabled = True
        ' Exceptions thrown in DoWork, such as a missing source folder, arrive here as e.Error; a
        ' cancelled run shows no message.
        If e.Error IsNot Nothing Then
            MessageBox.Show(Me, e.Error.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub BW_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BW.ProgressChanged
        Me.ProgressLabel.Text = e.UserState
        Me.ProgressBar1.Value = e.ProgressPercentage
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As EventArgs) Handles CancelButton.Click
        ' This only requests a stop; the worker checks at the start of each template, so a running
        ' utility finishes first.
        Me.BW.CancelAsync()
    End Sub

End Class
