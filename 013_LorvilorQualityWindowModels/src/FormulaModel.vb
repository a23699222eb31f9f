''' <summary>
''' Pairs a method string with its description. The constructor is Friend, so only code in this
''' assembly creates instances, and both values are read-only afterwards.
''' </summary>
Public Class FormulaModel
    Private _method As String
    Private _description As String

    Friend Sub New(ByVal method As String, ByVal description As String)
        Me._method = method
        Me._description = description
    End Sub

    Public ReadOnly Property Method As String
        Get
            Return _method
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            Return _description
        End Get
    End Property
End Class
