' Finds which files a save-as of the source application would overwrite in the destination folder,
' and lists them in the dialog. HasConflicts and the form's Load handler both call LoadConflicts,
' so a caller can check for conflicts before showing the dialog. Related application files are
' renamed to the destination file's base name before they are checked. External files are checked
' only when the destination folder differs from the source's folder.
Imports System.IO
Imports Lorvilor.QualityWindow.Models

Public Class SaveApplicationAsFileOverrideDialog
    Private _conflictsLoaded As Boolean

    Private _destinationPath As String
    Private _destinationFile As String
    Private _sourceApplication As ApplicationSchemaModel

    Public Sub New(destination As String, sourceApplication As ApplicationSchemaModel)
        InitializeComponent()
        _destinationFile = destination
        _destinationPath = ModelUtils.GetDirectoryNameOrRoot(destination)
        _sourceApplication = sourceApplication
        DestinationFolder.Text = _destinationPath
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Close()
    End Sub

    ''' <summary>
    ''' Builds the list if needed, then reports whether any entry was found. Callers can use this to
    ''' skip the dialog when nothing would be overwritten.
    ''' </summary>
    Public Function HasConflicts() As Boolean
        LoadConflicts()
        Return FileConflictList.Items.Count > 0
    End Function

    Private Sub LoadConflicts()
        If Not _conflictsLoaded Then
            FileConflictList.Items.Clear()
            Dim applicationFiles As Dictionary(Of String, String) = _sourceApplication.GetRelatedApplicationFiles()
            For Each applicationFile As KeyValuePair(Of String, String) In applicationFiles
                ' Swaps the source base name for the destination's, keeping the extension: a
                ' related file App.idx saved as New.app becomes New.idx in the destination folder.
                Dim destinationApplicationFilePath As String = Path.GetFileName(applicationFile.Value).Replace(Path.GetFileNameWithoutExtension(applicationFile.Value), Path.GetFileNameWithoutExtension(_destinationFile))
                destinationApplicationFilePath = Path.Combine(_destinationPath, destinationApplicationFilePath)
                ' A file counts as a conflict only when the source file exists and the renamed
                ' target already exists.
                If File.Exists(applicationFile.Value) AndAlso File.Exists(destinationApplicationFilePath) Then
                    FileConflictList.Items.Add(Path.GetFileName(destinationApplicationFilePath))
                End If
            Next

            ' External files keep their own names, so in the same folder they would match
            ' themselves and are skipped.
            If Not ModelUtils.GetDirectoryNameOrRoot(_sourceApplication.FileName).Equals(_destinationPath, StringComparison.InvariantCultureIgnoreCase) Then
                Dim relatedApplicationExternalFiles As List(Of String) = _sourceApplication.GetRelatedApplicationExternalFiles()
                For Each externalFile As String In relatedApplicationExternalFiles
                    If File.Exists(externalFile) AndAlso File.Exists(Path.Combine(_destinationPath, Path.GetFileName(externalFile))) Then
                        FileConflictList.Items.Add(Path.GetFileName(externalFile))
                    End If
                Next

                ' The flag is set only in this branch, so when the folders match, every call
                ' clears and rebuilds the list.
                _conflictsLoaded = True
            End If
        End If
    End Sub

    Private Sub SaveApplicationAsFileOverrideDialog_Load() Handles MyBase.Load
        LoadConflicts()
    End Sub
End Class
