' Gathers the data shown on an application's properties page. The constructor works out the
' application's data file names from its main file name and extension. It keeps the data file path
' so that RecordCount can divide that file's size by the record length on each read. AppProps
' pairs the application view model's current values with its underlying model's values, and is
' built once on first read. FileInfoViewModel and PropertyInfoViewModel are the row objects that
' the Files and AppProps lists hold.
Imports System.ComponentModel
Imports System.IO

Public Class AppPropertiesViewModel
    Private _qwtFile As String
    Private _qwdFile As String
    Private _qwiFile As String
    Private _qwxFile As String
    Private _qvmFile As String
    Private _viewFiles As List(Of String)
    Private _recordLength As Integer
    Private _files As New List(Of FileInfoViewModel)
    Private _appProps As List(Of PropertyInfoViewModel)
    Private _fieldProps As List(Of PropertyInfoViewModel)

    ''' <summary>
    ''' Describes whichever application AdminViewModel currently has open.
    ''' </summary>
    Public Sub New()
        Me.New(AdminViewModel.Instance.CurrentApplication)
    End Sub

    Public Sub New(ByVal model As ApplicationViewModel)

        With model
            Dim dotqw As String = ""
            Dim dotqwx As String = ""
            Dim dotqv As String = ""

            ' Only the .QWX entry depends on what is on disk: it gets the 6 suffix when a .QWX6
            ' file already sits beside the main file, while the other entries take their suffix
            ' from the main file name alone.
            If File.Exists(Path.ChangeExtension(.FileName, ".QWX6")) Then
                dotqwx = "6"  'check for 6.x extension
            End If

            If .FileName.EndsWith("6") Then  'Then check for .qw6 main extension
                dotqw = "6"
                dotqv = "QVM6."
            End If

            ' For APP.QW6 with no APP.QWX6 on disk, the entries are APP.QWT6, APP.QWD6, APP.QWI6,
            ' APP.QWX and APP.QVM6, followed by one entry for each stored query.
            _files.Add(New FileInfoViewModel(Path.ChangeExtension(.FileName, ".QWT" & dotqw)))
            ' Kept in a field because GetRecordCount reads this file's size later.
            _qwdFile = Path.ChangeExtension(.FileName, ".QWD" & dotqw)
            _files.Add(New FileInfoViewModel(_qwdFile))
            _files.Add(New FileInfoViewModel(Path.ChangeExtension(.FileName, ".QWI" & dotqw)))
            _files.Add(New FileInfoViewModel(Path.ChangeExtension(.FileName, ".QWX" & dotqwx)))
            _files.Add(New FileInfoViewModel(Path.ChangeExtension(.FileName, ".QVM" & dotqw)))

            ' Path.ChangeExtension replaces only the last extension of the main name. For a query
            ' with ID 3, this gives APP.QVM6.V3 when the name ends in 6 and APP.V3 otherwise.
            For Each qv As StoredQueryViewModel In .StoredQueries
                _files.Add(New FileInfoViewModel(Path.ChangeExtension(.FileName, String.Format(".{0}V", dotqv) & qv.ID.ToString)))
            Next

            _recordLength = .RecordLength
        End With

    End Sub

    ''' <summary>
    ''' Title and FilePath are read from AdminViewModel's current application at each access, not
    ''' from the model passed to the constructor.
    ''' </summary>
    Public ReadOnly Property Title() As String
        Get
            Return AdminViewModel.Instance.CurrentApplication.Title
        End Get
    End Property

    Public ReadOnly Property FilePath() As String
        Get
            Return AdminViewModel.Instance.CurrentApplication.FilePath
        End Get
    End Property

    ''' <summary>
    ''' Recomputed on every read, so it follows the data file's size at that moment.
    ''' </summary>
    Public ReadOnly Property RecordCount() As Long
        Get
            Return GetRecordCount()
        End Get
    End Property

    Public ReadOnly Property Files() As List(Of FileInfoViewModel)
        Get
            Return _files
        End Get
    End Property

    ''' <summary>
    ''' Built on first read and then cached, so later edits to the application do not appear in the
    ''' list.
    ''' </summary>
    Public ReadOnly Property AppProps() As List(Of PropertyInfoViewModel)
        Get
            If _appProps Is Nothing Then
                FillAppProps()
            End If
            Return _appProps
        End Get
    End Property

    Private Function GetFileInfo(ByVal filename As String) As FileInfo
        Return New FileInfo(filename)
    End Function

    ''' <summary>
    ''' The byte length is divided by the record length as a Double, and CLng rounds to the nearest
    ''' whole number, ties to even. For example, 1000 bytes at 128 per record gives 7.8125, reported
    ''' as 8. A missing file gives 0. A record length of zero makes the quotient non-finite, and
    ''' CLng then throws OverflowException.
    ''' </summary>
    Private Function GetRecordCount() As Long
        If File.Exists(_qwdFile) Then
            Return CLng(GetFileInfo(_qwdFile).Length() / _recordLength)
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Walks the model's properties through TypeDescriptor and matches each by name, ignoring case,
    ''' to a property of the application view model. Only matches whose view-model type is a value
    ''' type are kept, so strings and object references are left out. CurrentValue comes from the
    ''' view model and OriginalValue from the model, which lets IsChanged compare them.
    ''' </summary>
    Private Sub FillAppProps()
        Dim app = AdminViewModel.Instance.CurrentApplication
        Dim model = app.GetModel
        Dim modelProps = TypeDescriptor.GetProperties(model)
        Dim viewModelProps = TypeDescriptor.GetProperties(app)
        Dim modelProp As PropertyDescriptor
        Dim viewModelProp As PropertyDescriptor

        _appProps = New List(Of PropertyInfoViewModel)
        For Each modelProp In modelProps
            viewModelProp = viewModelProps.Find(modelProp.Name, True)
            If Not viewModelProp Is Nothing AndAlso viewModelProp.PropertyType.IsValueType Then
                _appProps.Add(New PropertyInfoViewModel() With {.PropertyName = modelProp.Name, .CurrentValue = viewModelProp.GetValue(app), .OriginalValue = modelProp.GetValue(model)})
            End If
        Next
    End Sub
End Class

''' <summary>
''' Wraps one file path for display; the path need not exist, and nothing touches the disk until a
''' property is read.
''' </summary>
Public Class FileInfoViewModel
    Private _filename As String
    Private _fileInfo As FileInfo

    Public Sub New(ByVal filename As String)
        _filename = filename
    End Sub

    ''' <summary>
    ''' Created on first use and reused. FileInfo keeps the state it read the first time, so Exists,
    ''' Size, Modified and Attributes describe the file as it was at that first read.
    ''' </summary>
    Private ReadOnly Property FileInfo() As FileInfo
        Get
            If _fileInfo Is Nothing Then
                _fileInfo = New FileInfo(_filename)
            End If
            Return _fileInfo
        End Get
    End Property

    Public ReadOnly Property Exists() As Boolean
        Get
            Return Me.FileInfo.Exists
        End Get
    End Property

    Public ReadOnly Property ExistsImage() As Image
        Get
            If Exists Then
                Return My.Resources.Okay16x16
            Else
                Return My.Resources.Error16x16
            End If
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return Me.FileInfo.Name
        End Get
    End Property

    Public ReadOnly Property DirectoryName() As String
        Get
            Return Me.FileInfo.DirectoryName
        End Get
    End Property

    Public ReadOnly Property Size() As String
        Get
            Return GetFileSize()
        End Get
    End Property

    Public ReadOnly Property Modified() As String
        Get
            Return Me.FileInfo.LastWriteTime.ToString
        End Get
    End Property

    Public ReadOnly Property Attributes() As FileAttributes
        Get
            Return Me.FileInfo.Attributes
        End Get
    End Property

    ''' <summary>
    ''' Lists every access rule, explicit and inherited, one per line as "identity: rights", with
    ''' identities translated to account names. A file that does not exist gives an empty string. A
    ''' fresh FileInfo is used rather than the cached one, so the rules are read at call time.
    ''' </summary>
    Public Function GetAccessRights() As String
        Dim sb As New System.Text.StringBuilder
        If Me.Exists Then
            Try
                Dim acl As Security.AccessControl.AuthorizationRuleCollection = _
                    GetFileInfo.GetAccessControl(Security.AccessControl.AccessControlSections.Access).GetAccessRules( _
                    True, _
                    True, _
                    GetType(Security.Principal.NTAccount))
                For Each ar As Security.AccessControl.FileSystemAccessRule In acl
                    sb.AppendLine(ar.IdentityReference.Value & ": " & ar.FileSystemRights.ToString())
                Next
            Catch ex As PlatformNotSupportedException
                ' Mono keeps no access rules for files: the reason is shown instead.
                sb.AppendLine(ex.Message)
            End Try
        End If
        Return sb.ToString
    End Function

    Private Function GetFileInfo() As FileInfo
        Return New FileInfo(_filename)
    End Function

    ''' <summary>
    ''' A missing file counts as 0 and shows as "0 bytes". Sizes below 1024 are shown in bytes,
    ''' sizes below 1048576 in kilobytes, and larger sizes in megabytes, with one decimal in the
    ''' current culture's format. For example, 1536 gives "1.5 KB" and 5242880 gives "5.0 MB".
    ''' </summary>
    Private Function GetFileSize() As String
        Dim Size As Long
        If Exists Then
            Size = Me.FileInfo.Length
        End If
        If Size < 1024 Then
            Return Size.ToString & " bytes"
        ElseIf Size < 1048576 Then
            Return (Size / 1024).ToString("N1") & " KB"
        Else
            Return (Size / 1048576).ToString("N1") & " MB"
        End If
    End Function

    Private Function GetDateModified() As String
        If Exists Then
            Return Me.FileInfo.LastWriteTime.ToString
        End If

        Return ""
    End Function

    Private Function GetAttributes() As FileAttributes
        If Exists Then
            Return Me.FileInfo.Attributes
        End If

        Return 0
    End Function


End Class

Public Class PropertyInfoViewModel
    Public Property PropertyName As String
    Public Property CurrentValue As Object
    Public Property OriginalValue As Object
    ''' <summary>
    ''' Compares the values with late-bound &lt;&gt;, so two separately boxed 5s count as unchanged.
    ''' Any exception from the comparison, such as for operand types that &lt;&gt; cannot handle, is
    ''' reported as unchanged.
    ''' </summary>
    Public ReadOnly Property IsChanged As Boolean
        Get
            Try
                Return CurrentValue <> OriginalValue
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property
End Class
