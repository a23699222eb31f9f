''' <summary>
''' One security setting: its key and its value.
''' </summary>
<Serializable> _
Public Class KeyValueModel
    Public Property Key As String
    Public Property Value As String
End Class
