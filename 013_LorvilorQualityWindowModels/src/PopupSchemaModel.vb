''' <summary>
''' Describes a popup by ID (default -1), title and file name, and holds three collections: column
''' definitions, levels and records. Each collection property replaces a null backing field with an
''' empty List, so readers never get Nothing. Only this class can replace a collection, so callers
''' fill it by adding to the returned one. Adding an item does not set that item's PopupID or Popup,
''' so the caller keeps those in step. RecordCount, FieldCount and LevelCount read through the same
''' properties, so asking for a count can create the empty list. The Title and FileName setters
''' compare with VB's &lt;&gt;, which treats Nothing and "" as equal. For example, setting Title to
''' "" while it is Nothing leaves it Nothing.
''' </summary>
Public Class PopupSchemaModel
    Public Property PopupID As Integer = -1
    Public Property Title As String
        Get
            Return _Title
        End Get
        Set(value As String)
            If _Title <> value Then
                _Title = value
            End If
        End Set
    End Property
    Private _Title As String
    Public Property FileName As String
        Get
            Return _FileName
        End Get
        Set(value As String)
            If _FileName <> value Then
                _FileName = value
            End If
        End Set
    End Property
    Private _FileName As String
    Public ReadOnly Property RecordCount As Integer
        Get
            Return Me.Records.Count
        End Get
    End Property
    Public ReadOnly Property FieldCount As Integer
        Get
            Return Me.Fields.Count
        End Get
    End Property
    Public ReadOnly Property LevelCount As Integer
        Get
            Return Me.Levels.Count
        End Get
    End Property
    Public Property Fields As ICollection(Of PopupFieldSchemaModel)
        Get
            If _Fields Is Nothing Then _Fields = New List(Of PopupFieldSchemaModel)
            Return _Fields
        End Get
        Private Set(value As ICollection(Of PopupFieldSchemaModel))
            _Fields = value
        End Set
    End Property
    Private _Fields As List(Of PopupFieldSchemaModel)

    Public Property Levels As ICollection(Of PopupLevelSchemaModel)
        Get
            If _Levels Is Nothing Then
                _Levels = New List(Of PopupLevelSchemaModel)
            End If
            Return _Levels
        End Get
        Private Set(value As ICollection(Of PopupLevelSchemaModel))
            _Levels = value
        End Set
    End Property
    Private _Levels As List(Of PopupLevelSchemaModel)

    Public Property Records As ICollection(Of PopupRecordModel)
        Get
            If _Records Is Nothing Then
                _Records = New List(Of PopupRecordModel)
            End If
            Return _Records
        End Get
        Private Set(value As ICollection(Of PopupRecordModel))
            _Records = value
        End Set
    End Property
    Private _Records As List(Of PopupRecordModel)

End Class
