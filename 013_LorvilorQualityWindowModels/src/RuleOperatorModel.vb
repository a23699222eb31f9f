''' <summary>
''' Pairs a rule operator's text with its description text.
''' </summary>
Public Class RuleOperatorModel
    Public Property [Operator] As String
    Public Property Description As String
End Class
