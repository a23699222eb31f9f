#Region "Imports"
Imports System.IO
Imports System.Threading
Imports Lorvilor.QualityWindow.Models

#End Region

Partial Public Class LegacyDataProvider
    Inherits DataProvider

#Region "Application File Operations"

    ''' <summary>
    ''' Saves the model to a new location
    ''' </summary>
    ''' <param name="model">The model to be saved</param>
    ''' <param name="destination">The file name for the target</param>
    ''' <param name="moveMode">When true, specifies that this is a MoveTo and not a SaveAs</param>
    ''' <param name="title">When not empty, the new title of the application</param>
    ''' <param name="saveViews">Passed on as the first save flag</param>
    ''' <param name="saveLogs">Passed on as the second save flag</param>
    ''' <param name="saveScript">Passed on as the third save flag</param>
    ''' <param name="saveData">Passed on as the fourth save flag</param>
    ''' <param name="token">The cancellation token</param>
    Public Overrides Sub SaveApplicationAs(model As ApplicationSchemaModel, destination As Object, moveMode As Boolean, title As String,
                                           saveViews As Boolean, saveLogs As Boolean, saveScript As Boolean, saveData As Boolean,
                                           Optional token As CancellationToken = Nothing)
        WithSerilogTimedOperation("SaveApplicationAs",
            Sub(logTimer)
                Dim fileName As String = model.FileName
                Dim targetFileName As String = destination.ToString()
                ' The save writes to a temporary location named after the target file, and its
                ' files are copied to the destination afterwards.
                Dim targetPath = GetTempPath(Path.GetFileName(targetFileName))
                Dim oldTransactionLogFile = model.TransactionLogFile
                Dim oldTitle = model.Title

                Try
                    ' The change log is named after the destination file, so
                    ' "D:\Apps\Plant.qw" gives "Plant.LOG".
                    model.TransactionLogFile = $"{Path.GetFileNameWithoutExtension(CStr(destination))}.LOG"
                    ' A null or empty title keeps the current title.
                    If Not String.IsNullOrEmpty(title) Then
                        model.Title = title
                    End If

                    SaveApplicationInternal(model, fileName, targetPath, saveViews, saveLogs, saveScript, saveData, token)
                Catch ex As Exception
                    ' Undo the name and title changes so that a failed save leaves the model
                    ' with its previous values before the exception is passed on.
                    model.TransactionLogFile = oldTransactionLogFile
                    model.Title = oldTitle
                    LogException(ex)
                    ' The temporary save folder is removed before the exception is passed on.
                    CleanupTempFolder(ModelUtils.GetDirectoryNameOrRoot(targetPath))
                    Throw ex
                End Try

                model.ApplicationID = 1
                Try
                    token.ThrowIfCancellationRequested()

                    Dim applicationFolder = ModelUtils.GetDirectoryNameOrRoot(destination.ToString())

                    ' Every file found for the temporary model is copied into the destination
                    ' folder, overwriting existing files.
                    Dim dictionary = GetFileNamesForModel(targetPath)
                    For Each kvp In dictionary
                        token.ThrowIfCancellationRequested()
                        Dim filePath = kvp.Value
                        Dim ext = Path.GetExtension(filePath).ToUpperInvariant()
                        Dim target = Path.Combine(applicationFolder, Path.GetFileName(filePath))
                        CopyReplace(filePath, target, True, True)
                    Next

                    MigrateApplicationExtraFiles(model, targetFileName, True)

                    WriteChangeLogOperation(model, targetFileName, CStr(IIf(moveMode, "MOVE", "SAVE AS")), "SCHEMA", "FILENAME", fileName, targetFileName)
                    Directory.SetCurrentDirectory(ModelUtils.GetDirectoryNameOrRoot(model.FileName))
                Finally
                    ' This removes the whole folder that holds the temporary save.
                    CleanupTempFolder(ModelUtils.GetDirectoryNameOrRoot(targetPath))
                End Try
            End Sub)
    End Sub

    Private Sub DeleteFolder(tempFolderPath As String)
        WithSerilogTimedOperation("CleanupTempFolder",
            Sub(logTimer)
                If Directory.Exists(tempFolderPath) Then
                    Try
                        For Each filePath In Directory.GetFiles(tempFolderPath, "*", SearchOption.AllDirectories)
                            Dim fileInfo As New FileInfo(filePath)
                            ' Directory.Delete fails on read-only files, so all attributes are
                            ' reset before the recursive delete.
                            fileInfo.Attributes = FileAttributes.Normal
                        Next
                        Directory.Delete(tempFolderPath, True)
                    Catch ex As Exception
                        LogException(ex)
                    End Try
                End If
            End Sub)
    End Sub

#End Region

End Class
