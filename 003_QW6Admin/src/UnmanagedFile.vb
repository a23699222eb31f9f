' Opens an existing file for reading through the Win32 CreateFile call and holds the returned
' SafeFileHandle until disposal. Handle returns Nothing until OpenRead has succeeded. A failed
' open is turned into the matching .NET exception from the last Win32 error. Dispose releases the
' handle.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles

''' <summary> 
''' Creates abstraction layer on physical InputFile. Supports diposing pattern.
''' </summary>
Friend Class UnmanagedFile
    Implements IDisposable
    Private Structure BY_HANDLE_FILE_INFORMATION
        Public dwFileAttributes As Integer
        Public ftCreationTime As Int32
        'FILETIME
        Public ftLastAccessTime As Int32
        'FILETIME
        Public ftLastWriteTime As Int32
        'FILETIME
        Public dwVolumeSerialNumber As Integer
        Public nFileSizeHigh As Integer
        Public nFileSizeLow As Integer
        Public nNumberOfLinks As Integer
        Public nFileIndexHigh As Integer
        Public nFileIndexLow As Integer
    End Structure
    Private Const FILE_ATTRIBUTE_NORMAL As Short = &H80S
    Private Const INVALID_HANDLE_VALUE As Short = -1
    Private Const GENERIC_READ As Integer = &H80000000
    Private Const GENERIC_WRITE As Integer = &H40000000
    Private Const CREATE_NEW As Integer = 1
    Private Const CREATE_ALWAYS As Integer = 2
    Private Const OPEN_EXISTING As Integer = 3

    <DllImport("kernel32.dll", SetLastError := true, CharSet :=CharSet.Unicode)> _
    Private Shared Function GetFileInformationByHandle(ByVal hFile As IntPtr, ByRef lpFileInformation As BY_HANDLE_FILE_INFORMATION) As Boolean
    End Function
    
    <DllImport("kernel32.dll", SetLastError := True, CharSet := CharSet.Unicode)> _
    Private Shared Function CreateFile(ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer,
    ByVal lpSecurityAttributes As IntPtr, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer,
    ByVal hTemplateFile As IntPtr) _
       As SafeFileHandle
    End Function

    Private handleValue As SafeFileHandle = Nothing

    Public Sub New()
    End Sub

    Public Sub OpenRead(ByVal Path As String)
        ' An empty path is rejected with the same ArgumentNullException as a null path.
        If Path Is Nothing OrElse Path.Length = 0 Then
            Throw New ArgumentNullException("Path")
        End If
        ' Share mode 0 blocks other opens of the file while this handle lives, and OPEN_EXISTING
        ' fails on a missing file instead of creating it.
        handleValue = CreateFile(Path, GENERIC_READ, 0, IntPtr.Zero, OPEN_EXISTING, 0, IntPtr.Zero)

        ' CreateFile reports failure with an invalid handle, not an exception. SetLastError on the
        ' import keeps the error code available for the next line.
        If handleValue.IsInvalid Then
            Marshal.ThrowExceptionForHR(Marshal.GetHRForLastWin32Error())
        End If
    End Sub


    Public ReadOnly Property Handle() As SafeFileHandle
        Get
            Dim ReadOnly_Handle As Microsoft.Win32.SafeHandles.SafeFileHandle
            ' Returns Nothing both before OpenRead and for an invalid handle, so callers only need
            ' to test for Nothing.
            If handleValue IsNot Nothing AndAlso Not handleValue.IsInvalid Then
                ReadOnly_Handle = handleValue
            Else
                ReadOnly_Handle = Nothing
            End If
            Return ReadOnly_Handle
        End Get
    End Property
#Region "IDisposable Support"
    Private disposedValue As Boolean = False
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Reading through Handle skips the release when no valid handle was ever opened.
                If Handle IsNot Nothing Then
                    Handle.Dispose()
                End If
            End If
        End If
        ' Set on every call, so a second Dispose does nothing.
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
