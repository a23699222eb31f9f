' Restores files from a zip archive into a chosen folder. Choosing a source archive fills the list
' view with one checked item per file entry: the item shows the decoded name and its Tag keeps the
' raw entry name for later lookup. The restore button reopens the archive and walks either the
' checked items or every item. For each one it builds a target path under the destination, skips
' paths that resolve outside it, asks before overwriting, and streams the entry to disk. The
' select buttons only toggle check marks, which matter only when RestoreSelectedCheckBox is
' checked.
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports PELTENOR.Core
Imports PELTENOR.UI.WinForms

Public Class RestoreApplicationDialog

#Region "Control Event Handlers"

    Private Sub BrowseDestinationButton_Click(sender As Object, e As EventArgs) Handles BrowseDestinationButton.Click

        DestinationTextBox.Text = GetFolderPath(Me, "Restore the archive to...")

    End Sub

    Private Sub BrowseSourceButton_Click(sender As Object, e As EventArgs) Handles BrowseSourceButton.Click

        ' Setting the text raises SourceTextBox_TextChanged, so the list is reloaded before the
        ' destination check below runs.
        SourceTextBox.Text = GetOpenArchiveFileName(Me, "")

        ' An existing destination is never replaced. Only an empty one is filled from the archive
        ' path via RemoveFileExtension.
        If String.IsNullOrEmpty(DestinationTextBox.Text) Then
            ' we don't have a destination chosen
            If FileExists(SourceTextBox.Text) Then
                DestinationTextBox.Text = RemoveFileExtension(SourceTextBox.Text)
            End If
        End If

    End Sub

    Private Sub SourceTextBox_TextChanged(sender As Object, e As EventArgs) Handles SourceTextBox.TextChanged
        Dim partDescription As String
        If FileExists(SourceTextBox.Text) Then
            ' The list is cleared only when the text names an existing file, so typing a partial
            ' path leaves the previous entries in place.
            ArchiveFilesListView.Items.Clear()
            Try
                Using sourceStream As FileStream = File.OpenRead(SourceTextBox.Text)
                    Using zipFile As New ZipFile(sourceStream)
                        For Each partEntry As ZipEntry In zipFile
                            ' Directory entries are left out, so only files can be listed and
                            ' restored.
                            If partEntry.IsFile Then
                                partDescription = Uri.UnescapeDataString(partEntry.Name)
                                ArchiveFilesListView.Items.Add(New ListViewItem(partDescription) With {.Checked = True, .Tag = partEntry.Name})
                            End If
                        Next
                    End Using
                End Using
            Catch ex As Exception
                ' Items added before a read error stay in the list.
                MessageBox.Show(ex.Message)
            End Try
        End If
        ArchiveFilesListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
    End Sub

#End Region


    Private Sub RestoreButton_Click(sender As Object, e As EventArgs) Handles RestoreButton.Click
        Dim partFileName As String
        Dim sourceFileName As String = SourceTextBox.Text
        Dim destinationDirectory As String = DestinationTextBox.Text

        If Not FileExists(sourceFileName) Then
            MessageBox.Show("Source archive file does not exist.")
            Exit Sub
        End If

        If Not PathExists(destinationDirectory) Then
            Directory.CreateDirectory(destinationDirectory)
        End If

        Dim partCollection As ICollection

        ' Both collections hold ListViewItems, so the loop below works the same way for either
        ' choice.
        If RestoreSelectedCheckBox.Checked Then
            partCollection = ArchiveFilesListView.CheckedItems
        Else
            partCollection = ArchiveFilesListView.Items
        End If

        Using ZipStream As FileStream = File.OpenRead(sourceFileName)
            Using ZipFileObject As New ZipFile(ZipStream)
                Dim partEntry As ZipEntry
                Dim doRestore As Boolean
                Dim userChoice As DialogResult

                For Each listViewItem As ListViewItem In partCollection
                    ' The raw entry name from Tag is used for the lookup because the displayed
                    ' text has been unescaped and may not match the stored name.
                    partEntry = ZipFileObject.GetEntry(If(TryCast(listViewItem.Tag, String), listViewItem.Text))
                    partFileName = partEntry.Name
                    ' Forward slashes in zip names become the platform separator before combining,
                    ' and the result is unescaped to match the names shown in the list.
                    partFileName = partFileName.Replace(Path.AltDirectorySeparatorChar, Path.DirectorySeparatorChar)
                    partFileName = Path.Combine(destinationDirectory, partFileName)
                    partFileName = System.Uri.UnescapeDataString(partFileName)
                    ' For example, an entry named "../x.txt" with destination "C:\Restore"
                    ' resolves to "C:\x.txt" and is skipped without notice.
                    If Not IsWithinDirectory(partFileName, destinationDirectory) Then
                        Continue For
                    End If
                    doRestore = True

                    If File.Exists(partFileName) Then
                        userChoice = MessageBox.Show(partFileName & " already exists. Overwrite?",
                    "Confirm Overwrite", MessageBoxButtons.YesNoCancel,
                    MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                        ' Cancel stops the whole restore at once. Files already written stay on
                        ' disk, and the completion message is not shown.
                        If userChoice = DialogResult.Cancel Then
                            MessageBox.Show("Restore cancelled.", "Restore Application", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        ElseIf userChoice = DialogResult.No Then
                            doRestore = False
                        End If
                    End If

                    If doRestore Then
                        ' Creates any subfolders named in the entry path, since FileMode.Create
                        ' needs the parent folder to exist.
                        Directory.CreateDirectory(Path.GetDirectoryName(partFileName))
                        Using OutputStream As New FileStream(partFileName, FileMode.Create, FileAccess.Write)
                            Using PartStream As Stream = ZipFileObject.GetInputStream(partEntry)
                                ' Copy the content to the file.
                                PartStream.CopyTo(OutputStream, 4092)
                            End Using
                        End Using
                    End If
                Next

                ZipFileObject.Close()

            End Using
        End Using
        MessageBox.Show("Restore complete.", "Restore Application", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Returns True only when filePath, after full-path resolution, lies under directoryPath.
    ''' </summary>
    Private Shared Function IsWithinDirectory(filePath As String, directoryPath As String) As Boolean
        Dim basePath As String = Path.GetFullPath(directoryPath)
        ' The trailing separator stops a sibling such as "C:\RestoreOld\a" from matching the base
        ' "C:\Restore".
        If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            basePath &= Path.DirectorySeparatorChar.ToString()
        End If
        Dim fullPath As String = Path.GetFullPath(filePath)
        ' The comparison is ordinal and ignores case, matching the usual Windows path rules.
        Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub CloseButton_Click(sender As Object, e As EventArgs) Handles CloseButton.Click
        ' Closing reports Cancel to the caller whether or not a restore has run.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub SelectAllButton_Click(sender As Object, e As EventArgs) Handles SelectAllButton.Click
        For Each listViewItem As ListViewItem In ArchiveFilesListView.Items
            listViewItem.Checked = True
        Next
    End Sub

    Private Sub SelectNoneButton_Click(sender As Object, e As EventArgs) Handles SelectNoneButton.Click
        For Each listViewItem As ListViewItem In ArchiveFilesListView.Items
            listViewItem.Checked = False
        Next
    End Sub
End Class
