' Runs an external checker, QW6Check.exe from the application folder, once per matching file in
' the configured source folder, on a BackgroundWorker so the form stays responsive. Execute saves
' the path, disables the panel and starts the worker. The worker's progress text and percent reach
' the label and bar through ProgressChanged, and completion re-enables the panel. The path is
' loaded from Configuration on load and saved again on close.
Imports System.ComponentModel
Imports System.IO

Public Class Form1

    Private Sub BW_DoWork(sender As Object, e As DoWorkEventArgs) Handles BW.DoWork

        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        Dim qw6Path = Path.Combine(Application.StartupPath, "QW6Check.exe")

        Dim applicationFiles() As String

        ' The pattern takes names ending in QWT plus at most one more character.
        applicationFiles = Directory.GetFiles(Configuration.Instance.SourcePath, "*.QWT?")
        Dim count As Integer
        For Each applicationFile In applicationFiles
            ' Cancel is only checked between files; a checker already running is waited out, not
            ' stopped.
            If worker.CancellationPending Then
                Exit For

            End If

            count += 1
            ' Progress is reported before each file runs, so with 4 files the second reports
            ' CInt(2 / 4 * 100) = 50, and 100 shows while the last file is still being checked.
            worker.ReportProgress(CInt(count / applicationFiles.Length * 100),
                              count & " of " & applicationFiles.Length & "; " & applicationFile)

            ' Quoting keeps a path with spaces as one argument; waiting runs the files one at a
            ' time.
            Using p = Process.Start(qw6Path, """" & applicationFile & """")
                p.WaitForExit()
            End Using
        Next

        ' Reached after a cancel too, since the loop only exits.
        worker.ReportProgress(100, "Complete.")

    End Sub

    Private Sub BW_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BW.RunWorkerCompleted
        Me.Panel1.Enabled = True

        If Not (e.Error Is Nothing) Then
            Me.ProgressLabel.Text = e.Error.Message
            Me.ProgressBar1.Value = 0

        End If
    End Sub

    Private Sub BW_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles BW.ProgressChanged
        Me.ProgressLabel.Text = CStr(e.UserState)
        Me.ProgressBar1.Value = e.ProgressPercentage
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As EventArgs) Handles CancelButton.Click
        Me.BW.CancelAsync()
    End Sub

    Private Sub SaveConfig()
        Configuration.Instance.SourcePath = Me.SourcePathTextBox.Text

        Configuration.Instance.Save()

    End Sub

    Private Sub ExecuteButton_Click(sender As Object, e As EventArgs) Handles ExecuteButton.Click

        Me.SaveConfig()

        ' RunWorkerCompleted re-enables the panel.
        Me.Panel1.Enabled = False
        If Not Me.BW.IsBusy Then
            Me.BW.RunWorkerAsync()

        End If

    End Sub

    Private Sub BrowseSourceButton_Click(sender As Object, e As EventArgs) Handles BrowseSourceButton.Click

        Using dlg As New FolderBrowserDialog
            dlg.ShowNewFolderButton = False
            dlg.RootFolder = Environment.SpecialFolder.Desktop

            If dlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                Me.SourcePathTextBox.Text = dlg.SelectedPath
            End If

        End Using

    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        Me.Text = Application.ProductName

        Configuration.Instance.Load()
        Me.SourcePathTextBox.Text = Configuration.Instance.SourcePath

    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)

        Me.SaveConfig()

        MyBase.OnFormClosing(e)

    End Sub

    Private Sub LogFileLinkLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LogFileLinkLabel.LinkClicked
        System.Diagnostics.Process.Start("NOTEPAD", Path.Combine(Configuration.Instance.SourcePath, "QW6CHECK.LOG"))
    End Sub

End Class
