''' <summary>
''' COM-visible pair of a rule name and its description, with a public parameterless constructor so
''' COM clients can create instances.
''' </summary>
<ComClass(ChartRuleViolation.ClassId, ChartRuleViolation.InterfaceId, ChartRuleViolation.EventsId)>
Public Class ChartRuleViolation

    Public Const ClassId As String = "991cf9f5-6d1b-42bf-8105-58957a4de9da"
    Public Const InterfaceId As String = "01bc2611-f5a3-4af8-899e-28d70830a220"
    Public Const EventsId As String = "46dde63d-715d-42d0-9a2a-7d01410adc36"

    Public Property RuleName As String
    Public Property RuleDescription As String

    Public Sub New()

        MyBase.New()
    End Sub

End Class
