' Collects a source file and a destination archive path, checks both, and passes them to the
' shared admin view model to archive the application. Picking or setting a source that exists
' fills in a default destination: a QWArchive folder beside the source, with a .QWZ extension. The
' Backup button closes the dialog with OK only when the archive call returns without throwing.
' Cancel closes it with Cancel.
Imports System.IO

Public Class BackupApplicationDialog

    Protected Overrides Sub OnLoad(e As EventArgs)

        MyBase.OnLoad(e)

    End Sub
    ''' <summary>
    ''' Checks run in this order: source blank, source characters, destination blank, destination
    ''' characters. The first failure shows a message and leaves the dialog open so the user can
    ''' correct the entry.
    ''' </summary>
    Private Sub BackupButton_Click(sender As Object, e As EventArgs) Handles BackupButton.Click

        Dim sourceName = Me.SourceFileName
        Dim destinationName = Me.DestinationFileName

        If String.IsNullOrWhiteSpace(sourceName) Then
            MessageBox.Show("Source path and file name is missing or invalid.",
                            My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        If Not sourceName.IsValidPath Then
            MessageBox.Show("Source path contains invalid path and/or file name characters.",
                            My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        If String.IsNullOrWhiteSpace(destinationName) Then
            MessageBox.Show("Destination path and file name is missing or invalid.",
                            My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        If Not destinationName.IsValidPath Then
            MessageBox.Show("Destination path contains invalid path and/or file name characters.",
                            My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Me.UseWaitCursor = True

        Try
            AdminViewModel.Instance.ArchiveApplication(sourceName, destinationName)
        Catch ex As Exception
            Me.UseWaitCursor = False
            MessageBox.Show(ex.Message, "Archive Application", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        Me.UseWaitCursor = False

        MessageBox.Show("Application archived successfully.", "Archive Application",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)

        ' Setting OK lets the caller tell a finished archive apart from a cancellation.
        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click

        Me.DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub BrowseDestinationButton_Click(sender As Object, e As EventArgs) Handles BrowseDestinationButton.Click

        ' Browsing does nothing until a source is entered, because the suggested folder and name
        ' come from it.
        If Not String.IsNullOrEmpty(Me.SourceFileName) Then
            Dim initialPath = PathCombine({GetPathPart(Me.SourceFileName), "QWArchive"})
            Dim initialFileName = GetFilePart(Me.SourceFileName, False)
            ' Example: a source file named Main gives Main plus an underscore and the current
            ' local time to the second, offered in the QWArchive folder under the source's folder.
            initialFileName = initialFileName & Date.Now.ToString("_yyyy-MM-dd-HH-mm-ss")
            Dim fileName = GetSaveArchiveFileName(Me, initialPath, initialFileName)
            If Not String.IsNullOrEmpty(fileName) Then
                DestinationTextBox.Text = fileName
            End If
        End If

    End Sub

    Private Sub BrowseSourceButton_Click(sender As Object, e As EventArgs) Handles BrowseSourceButton.Click

        Dim fileName = GetOpenFileName(Me, "", True)
        If Not String.IsNullOrEmpty(fileName) Then
            SourceTextBox.Text = fileName
        End If
        ' Only a blank destination is filled, so a path the user typed is kept; nothing happens
        ' unless the source text names an existing file.
        If String.IsNullOrEmpty(Me.DestinationTextBox.Text) AndAlso
           File.Exists(SourceTextBox.Text) Then
            DestinationTextBox.Text = PathCombine({GetPathPart(Me.SourceFileName), "QWArchive",
                                     ChangeFileExtension(MakeDefaultArchiveFileName(SourceTextBox.Text), ".QWZ")})
        End If

    End Sub

    Public Property SourceFileName As String
        Get
            Return SourceTextBox.Text
        End Get
        Set(value As String)
            SourceTextBox.Text = value
            ' Unlike the browse handler, this setter overwrites any destination already entered
            ' whenever the new source exists.
            If value.FileExists Then
                Me.DestinationFileName = PathCombine({GetPathPart(value), "QWArchive",
                                                           ChangeFileExtension(MakeDefaultArchiveFileName(value), ".QWZ")})
            End If
        End Set
    End Property

    Public Property DestinationFileName As String
        Get
            Return DestinationTextBox.Text
        End Get
        Set(value As String)
            DestinationTextBox.Text = value
        End Set
    End Property

End Class
