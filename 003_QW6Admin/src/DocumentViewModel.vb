''' <summary>
''' Plain data holder with three settable string properties and no behavior.
''' </summary>
Public Class DocumentViewModel
    Public Property Name As String
    Public Property Template As String
    Public Property View As String

End Class
