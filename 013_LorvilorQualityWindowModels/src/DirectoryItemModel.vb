''' <summary>
''' Holds one directory entry: its own ID, the owning directory's ID and object, access rights, file
''' name, view name and title. The constructor sets both IDs to -1, the directory to Nothing and
''' every string to empty, so a new item reads empty strings rather than Nothing. The properties are
''' plain fields with no validation or change notification. DirectoryID and Directory are set
''' independently, so nothing keeps the ID matching the object it sits beside.
''' </summary>
Public Class DirectoryItemModel
    Private _DirectoryID As Integer
    Private _Directory As DirectoryModel
    Private _DirectoryItemID As Integer
    Private _AccessRights As String
    Private _FileName As String
    Private _ViewName As String
    Private _Title As String

    Public Sub New()
        _DirectoryID = -1
        _DirectoryItemID = -1
        _Directory = Nothing
        _AccessRights = ""
        _FileName = ""
        _Title = ""
        _ViewName = ""
    End Sub

    Public Property DirectoryItemID As Integer
        Get
            Return _DirectoryItemID
        End Get
        Set(value As Integer)
            _DirectoryItemID = value
        End Set
    End Property

    Public Property DirectoryID As Integer
        Get
            Return _DirectoryID
        End Get
        Set(value As Integer)
            _DirectoryID = value
        End Set
    End Property

    Public Property Directory As DirectoryModel
        Get
            Return _Directory
        End Get
        Set(value As DirectoryModel)
            _Directory = value
        End Set
    End Property

    Public Property AccessRights As String
        Get
            Return _AccessRights
        End Get
        Set(value As String)
            _AccessRights = value
        End Set
    End Property

    Public Property FileName As String
        Get
            Return _FileName
        End Get
        Set(value As String)
            _FileName = value
        End Set
    End Property

    Public Property ViewName As String
        Get
            Return _ViewName
        End Get
        Set(value As String)
            _ViewName = value
        End Set
    End Property

    Public Property Title As String
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
        End Set
    End Property

End Class
