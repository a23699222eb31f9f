''' <summary>
''' Holds a saved query: ID, name, file name, an update-only flag and a view schema. FileName turns
''' a null or empty value into "" on read, and ViewSchema creates a new ViewSchemaModel on first
''' read, so neither returns Nothing. LabelText and Fields are read-only shortcuts to Name and the
''' schema's field list, so reading Fields can create the schema. Name starts as Nothing, and its
''' &lt;&gt; check treats Nothing and "" as equal. For example, setting Name to "" first leaves it,
''' and LabelText, Nothing.
''' </summary>
Public Class StoredQueryModel
    Public Property ID As Integer

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            If _Name <> value Then
                _Name = value
            End If
        End Set
    End Property
    Private _Name As String


    Public Property FileName() As String
        Get
            If String.IsNullOrEmpty(_FileName) Then _FileName = ""
            Return _FileName
        End Get
        Set(value As String)
            _FileName = value
        End Set
    End Property
    Private _FileName As String

    Public Property ViewSchema As ViewSchemaModel
        Get
            If _ViewSchema Is Nothing Then
                _ViewSchema = New ViewSchemaModel
            End If
            Return _ViewSchema
        End Get
        Set(value As ViewSchemaModel)
            _ViewSchema = value
        End Set
    End Property
    Private _ViewSchema As ViewSchemaModel

    Public Property UpdateOnly As Boolean

    ''' <summary>
    ''' The label of the query's view: its name.
    ''' </summary>
    Public ReadOnly Property LabelText As String
        Get
            Return Name
        End Get
    End Property

    ''' <summary>
    ''' The output fields of the query's view.
    ''' </summary>
    Public ReadOnly Property Fields As List(Of ViewFieldSchemaModel)
        Get
            Return ViewSchema.Fields
        End Get
    End Property

End Class
