''' <summary>
''' Stores one popup row as an ArrayList of string values plus its level and ordinal; Key reads and
''' writes index 0 and ParentKey index 1, converting between Object and String through the default
''' Values indexer. When an index is at or past the end, the indexer appends exactly one entry:
''' reading appends "" and writing appends the value. Indexes therefore have to be reached in order.
''' For example, on an empty record, setting ParentKey stores its value at index 0, where Key then
''' reads it.
''' </summary>
Public Class PopupRecordModel

    Public Property PopupRecordID As Integer

    Public Property PopupID As Integer

    Public Property Key As Object
        Get
            Return Values(0)
        End Get
        Set(value As Object)
            Values(0) = value
        End Set
    End Property
    Public Property ParentKey As Object
        Get
            Return Values(1)
        End Get
        Set(value As Object)
            Values(1) = value
        End Set
    End Property
    Public Property Level As Integer
    Public Property Ordinal As Integer
    Default Public Property Values(index As Integer) As String
        Get
            If index >= ValueArray.Count Then
                ValueArray.Add("")
            End If
            Return ValueArray.Item(index)
        End Get
        Set(value As String)
            If index >= ValueArray.Count Then
                ValueArray.Add(value)
            Else
                ValueArray.Item(index) = value
            End If
            Return
        End Set
    End Property
    Public Property ValueArray As ArrayList
        Get
            If _values Is Nothing Then
                _values = New ArrayList
            End If
            Return _values
        End Get
        Set(value As ArrayList)
            _values = value
        End Set
    End Property
    Private _values As ArrayList
    Public Property Popup As PopupSchemaModel
End Class
