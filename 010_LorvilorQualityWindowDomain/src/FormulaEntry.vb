''' <summary>
''' Presents a slimmer version of Formula and Function model with the focus on Method and its description.
''' </summary>
Public Class FormulaEntry

    Private _method As String
    Private _description As String

    ''' <summary>
    ''' Friend, so only this assembly can create entries. Both values are fixed here and exposed
    ''' read-only.
    ''' </summary>
    Friend Sub New(method As String, description As String)
        Me._method = method
        Me._description = description
    End Sub

    Public ReadOnly Property Method As String
        Get
            Return _method
        End Get
    End Property

    Public ReadOnly Property [Description] As String
        Get
            Return _description
        End Get
    End Property

End Class
