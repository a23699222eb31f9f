''' <summary>
''' COM-visible holder for a band's numeric value, its formatted text, a label and a visibility
''' flag; the public parameterless constructor lets COM clients create it.
''' </summary>
<ComClass(ChartColorBand.ClassId, ChartColorBand.InterfaceId, ChartColorBand.EventsId)>
Public Class ChartColorBand

    Public Const ClassId As String = "933c025d-76f8-4415-87b5-a1601050eeeb"
    Public Const InterfaceId As String = "fa312316-7cc2-40e5-9172-e67b4970b013"
    Public Const EventsId As String = "334855ce-023b-40d5-897e-f0cf4587607c"

    Public Property Value As Double
    Public Property FormattedValue As String
    Public Property Label As String
    Public Property Visible As Boolean

    Public Sub New()

        MyBase.New()
    End Sub

End Class
