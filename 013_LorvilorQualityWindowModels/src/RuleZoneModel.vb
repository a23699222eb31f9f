''' <summary>
''' Identifies a rule zone by ID, with a name and description.
''' </summary>
Public Class RuleZoneModel
    Public Property RuleZoneID As Integer
    Public Property Name As String
    Public Property Description As String
End Class
