''' <summary>
''' An immutable pair of a validity flag and a message, both fixed by the constructor and exposed
''' read-only.
''' </summary>
Public Class ValidationResult
    Private _IsValid As Boolean
    Private _Message As String

    Public Sub New(isValid As Boolean, message As String)
        _IsValid = isValid
        _Message = message
    End Sub

    Public ReadOnly Property IsValid As Boolean
        Get
            Return _IsValid
        End Get
    End Property

    Public ReadOnly Property Message As String
        Get
            Return _Message
        End Get
    End Property

End Class
