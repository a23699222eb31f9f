' COM-visible set of chart colors with one property per chart element, each initialized to a
' default so a new instance is usable without setup.
Option Explicit On
Option Strict On


<ComClass(ChartColors.ClassId, ChartColors.InterfaceId, ChartColors.EventsId)>
Public Class ChartColors

    Public Const ClassId As String = "816f7b33-add5-416c-885f-961285bfaad9"
    Public Const InterfaceId As String = "1fb0a097-c4f8-4ff8-8dd3-c13a9d34310d"
    Public Const EventsId As String = "90b991ac-2f44-414b-8ba9-350e85712124"

    ''' <summary>
    ''' Upper and lower limits share defaults: control colors are 192,0,0, warning colors are
    ''' 255,255,0, and spec colors are white.
    ''' </summary>
    Public Property UpperSpecColor As Color = Color.White
    Public Property UpperControlColor As Color = Color.FromArgb(192, 0, 0)
    Public Property UpperWarningColor As Color = Color.FromArgb(255, 255, 0)
    Public Property TargetColor As Color = Color.FromArgb(0, 192, 0)
    Public Property TargetLineColor As Color = Color.FromArgb(0, 255, 0)
    Public Property AverageLineColor As Color = Color.FromArgb(0, 255, 255)
    ''' <summary>
    ''' Lines and points differ: chart lines default to pure blue, and points to the darker 0,0,128.
    ''' </summary>
    Public Property ChartLineColor As Color = Color.FromArgb(0, 0, 255)
    Public Property ChartPointColor As Color = Color.FromArgb(0, 0, 128)
    Public Property HighlightColor As Color = Color.Cyan
    Public Property LowerWarningColor As Color = Color.FromArgb(255, 255, 0)
    Public Property LowerControlColor As Color = Color.FromArgb(192, 0, 0)
    Public Property LowerSpecColor As Color = Color.FromArgb(255, 255, 255)
    Public Property TickMarkColor As Color = Color.LightGray

End Class
