''' <summary>
''' Groups a scale range and ratio, a bounds rectangle, a color and a ChartColorBand into one
''' argument object.
''' </summary>
Public Class DrawColorBandArgs
    Public ScaleMax As Double
    Public ScaleMin As Double
    Public ScaleRatio As Double
    Public Bounds As GFXRECT
    Public Color As System.Drawing.Color
    Public Band As ChartColorBand
End Class
