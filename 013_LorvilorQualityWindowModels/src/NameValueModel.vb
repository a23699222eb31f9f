''' <summary>
''' Pairs a name with a value of any type. Both are set by the constructor and can be replaced later
''' through their setters, with no checks or change notification.
''' </summary>
Public Class NameValueModel(Of TValue)
    Private _Name As String
    Private _Value As TValue

    Public Sub New(ByVal name As String, ByVal value As TValue)
        _Name = name
        _Value = value
    End Sub

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    Public Property Value As TValue
        Get
            Return _Value
        End Get
        Set(value As TValue)
            _Value = value
        End Set
    End Property
End Class
