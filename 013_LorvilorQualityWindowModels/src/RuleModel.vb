''' <summary>
''' Holds one rule's condition, limits, zone and notification options. Clone is shallow through
''' MemberwiseClone, so the copy shares the original's RuleNotificationOptionsModel instance.
''' </summary>
Public Class RuleModel
    Implements ICloneable
    Public Property RuleNotificationOptions As New RuleNotificationOptionsModel

    Public Property RuleID As Integer
    Public Property Name As String
    Public Property Condition As String
    Public Property Description As String
    Public Property Max As Integer
    Public Property Min As Integer
    Public Property Zone As String

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone
    End Function
End Class
