' Runs file copy, move, delete, read and folder-creation calls through one Polly policy wrap built
' in the constructor, so transient IOExceptions are retried and logged as warnings. Errors whose
' message mentions a network get five retries with doubling waits. Other IOExceptions get three
' immediate retries, except sharing errors reading "used by another process". Exceptions that are
' not IOException propagate at once.
Imports Polly
Imports Polly.Wrap
Imports QW.Logging
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Use the version QW.Shared.FileOperations
''' </summary>

<Obsolete("This version will be removed. Use the version QW.Shared.FileOperations")>
Public Class FileOperations
    Private ReadOnly _policyWrap As PolicyWrap

    Private ReadOnly _Logger As QWLogger = New QWLogger(GetType(FileOperations))

    Public Sub New()
        ' Waits 2^attempt seconds before each retry: 2, 4, 8, 16 and 32 s, 62 s in all, then
        ' rethrows.
        Dim networkPolicy = Policy.Handle(Of IOException)(Function(ex) IsNetworkError(ex)).WaitAndRetry(5, Function(retryAttempt) TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)), Sub(exception, timeSpan, retryCount, context) _Logger.LogWarning($"Network error retry {retryCount}: {exception.Message}"))

        ' Retries at once, up to three times, any IOException that is neither a network nor a
        ' file-in-use error.
        Dim generalIOPolicy = Policy.Handle(Of IOException)(Function(ex) Not IsNetworkError(ex) AndAlso Not IsFileInUseError(ex)).Retry(3, Sub(exception, retryCount) _Logger.LogWarning($"General IO error retry {retryCount}: {exception.Message}"))

        ' The network policy is the outer one, so each of its retries reruns the inner general
        ' policy; a general error still failing after three retries passes through it unhandled.
        _policyWrap = Policy.Wrap(networkPolicy, generalIOPolicy)
    End Sub

    Private Function IsNetworkError(ex As IOException) As Boolean
        Return ex.Message.IndexOf("network", StringComparison.OrdinalIgnoreCase) >= 0 OrElse TypeOf ex.InnerException Is System.Net.WebException
    End Function

    Private Function IsFileInUseError(ex As IOException) As Boolean
        Return ex.Message.IndexOf("used by another process", StringComparison.OrdinalIgnoreCase) >= 0
    End Function

    Public Sub CopyFileWithRetry(sourcePath As String, destinationPath As String)
        _policyWrap.Execute(Sub() File.Copy(sourcePath, destinationPath, True))
    End Sub

    Public Sub DeleteFileWithRetry(sourcePath As String)
        _policyWrap.Execute(Sub()
                                ' Checked inside the lambda, so a retry after the file is gone
                                ' does nothing; the 100 ms pause runs on every attempt.
                                If File.Exists(sourcePath) Then
                                    Threading.Thread.Sleep(100)

                                    Dim fileInfo As New FileInfo(sourcePath)
                                    ' Clears ReadOnly, since File.Delete throws
                                    ' UnauthorizedAccessException on a read-only file, and no
                                    ' policy here retries that.
                                    fileInfo.Attributes = FileAttributes.Normal

                                    File.Delete(sourcePath)
                                End If
                            End Sub)
    End Sub

    Public Function CopyFileWithRetry(source As FileInfo, destinationPath As String) As FileInfo
        Return _policyWrap.Execute(Function()
                                       ' This changes the attributes of the source file itself,
                                       ' not only those of the copy.
                                       source.Attributes = FileAttributes.Normal
                                       Return source.CopyTo(destinationPath, True)
                                   End Function)
    End Function

    Public Sub MoveFileWithRetry(source As FileInfo, destinationPath As String)
        _policyWrap.Execute(Sub()
                                source.Attributes = FileAttributes.Normal
                                source.MoveTo(destinationPath)
                            End Sub)
    End Sub

    Public Function ReadTextFileFileWithRetry(filePath As String) As String
        Return _policyWrap.Execute(Function() File.ReadAllText(filePath))
    End Function

    Public Function CreateFolderWithRetry(folderPath As String) As DirectoryInfo
        Return _policyWrap.Execute(Function() Directory.CreateDirectory(folderPath))
    End Function

End Class
