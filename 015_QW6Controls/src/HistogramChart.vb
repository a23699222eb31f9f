' Renders a histogram of one ChartVariable onto a GraphicsWrapper given by the caller. The chart
' has a background, an optional header and info icon, colored limit bands behind horizontal
' frequency bars, band labels, an axis strip, a last-value box and a footer. Draw stores the
' wrapper in _GFX and calls the private painters in a fixed back-to-front order, so later items
' paint over earlier ones. Each painter gets its area from a Get*Rect function. These layout
' functions build on one another from the outer chart rectangle inward and measure text through
' _GFX, so they only work after Draw has assigned a wrapper. That same stored wrapper is what the
' Save methods export and what Dispose releases.
Option Explicit On
Option Infer Off
Option Compare Binary
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.IO
Imports System.Drawing


''' <summary>
''' ComClass exposes the public members to COM, using the three GUID constants below for the class,
''' its interface and its events.
''' </summary>
<ComClass(HistogramChart.ClassId, HistogramChart.InterfaceId, HistogramChart.EventsId)> _
Public Class HistogramChart
    Implements IDisposable



    '
    ' COM GUIDs
    ' 
    Public Const ClassId As String = "1e021804-23c2-4571-814a-65f1c9e4b3f9"
    Public Const InterfaceId As String = "9e48baad-9235-4f62-b286-07ff33a156ed"
    Public Const EventsId As String = "1a3d048b-ad1e-4b0b-b101-8bc8f876a771"

    Private _ComparisonDataVariable As ChartVariable
    Private _Colors As ChartColors

    Public Property ChartBackColor As Color = Color.LightGoldenrodYellow
    Public Property ChartForeColor As Color = Color.Black
    Public Property AxisBackColor As Color = Color.White
    Public Property AxisForeColor As Color
    Public Property ValueBackColor As Color = Color.Transparent
    Public Property ValueForeColor As Color
    Public Property FooterBackColor As Color = Color.Transparent
    Public Property FooterForeColor As Color
    Public Property HeaderBackColor As Color = Color.Transparent
    Public Property HeaderForeColor As Color

    Public Property ShowInfoIcon As Boolean = True
    Public Property ShowHeader As Boolean = True
    Public Property ShowFooter As Boolean = True
    Public Property ShowAxisBox As Boolean = True
    Public Property ShowBandLabels As Boolean = True
    Public Property ShowLastValueBox As Boolean = True


    Public Property DataVariable As ChartVariable
    ''' <summary>
    ''' Created on first read when nothing has been assigned, so the band and bar painters can read
    ''' colors without a null check; assigning Nothing just makes the next read create a fresh
    ''' default set.
    ''' </summary>
    Public Property Colors As ChartColors
        Get
            If _Colors Is Nothing Then
                _Colors = New ChartColors
            End If
            Return _Colors
        End Get
        Set(value As ChartColors)
            _Colors = value
        End Set
    End Property

    ''' <summary>
    ''' Used as the gap at every level of the layout: the inner chart inset, the spacing around the
    ''' header, bands, axis and value box, and the right-edge trim of the histogram bars.
    ''' </summary>
    Public Property Padding As Integer = 4
    ''' <summary>
    ''' The outer rectangle is built from Width and Height, and Draw fills the background with them,
    ''' so the caller must set both before Draw; nothing here reads them from the wrapper.
    ''' </summary>
    Public Property Width As Integer
    Public Property Height As Integer
    Public Property HeaderText As String
    Public Property HeaderFont As GFXFONT = SystemFonts.DefaultFont.ToGFXFONT
    Public Property FooterFont As GFXFONT = SystemFonts.DefaultFont.ToGFXFONT
    Public Property LabelFont As GFXFONT = SystemFonts.DefaultFont.ToGFXFONT
    Public Property FooterText As String
    Public Property AxisFont As GFXFONT = SystemFonts.DefaultFont.ToGFXFONT
    Public Property ValueFont As GFXFONT = SystemFonts.DefaultFont.ToGFXFONT

    ''' <summary>
    ''' Set only by Draw and then shared by every painter, layout function, Save method and Dispose.
    ''' </summary>
    Dim _GFX As GraphicsWrapper


    ''' <summary>
    ''' The call order is the paint order: the bands are filled before DrawPoints so the bars sit on
    ''' top of them, and the axis, value box and footer come last so they overlay the plot area.
    ''' </summary>
    Public Sub Draw(gfx As GraphicsWrapper)
        _GFX = gfx
        'Erase Background
        _GFX.FillRectangle(0, 0, _Width, _Height, ChartBackColor.ToOle)

        If ShowHeader = True Then
            DrawHeader()
        End If

        If ShowInfoIcon = True Then
            DrawInfoIcon()
        End If

        DrawColorBands()

        If ShowBandLabels = True Then
            DrawColorBandLabels()
        End If

        DrawPoints()

        If ShowAxisBox = True Then
            DrawAxis()
        End If

        If ShowLastValueBox = True Then
            DrawLastValueBox()
        End If

        If ShowFooter Then
            DrawFooter()
        End If

    End Sub

    Private Sub DrawHeader()
        Dim r As GFXRECT = GetHeaderRect()
        Dim f As GFXFONT = HeaderFont
        f.fontColor = HeaderForeColor.ToOle
        'Draw Background
        If HeaderBackColor <> Color.Transparent Then
            _GFX.FillRectangle(r.x, r.y, r.cx, r.cy, HeaderBackColor.ToOle)
        End If

        'Draw Text
        Dim text As String
        text = HeaderText
        If String.IsNullOrEmpty(text) Then
            ' An empty HeaderText falls back to the variable's display name.
            text = DataVariable.DisplayName
        End If
        _GFX.DrawText2(text, r, f, GfxTextAlignment.Near, GfxTextAlignment.Center, GfxTextFormatFlags.NoWrap, GfxTextTrimming.ELLIPSIS_CHAR)


    End Sub

    Private Sub DrawFooter()
        Dim r As GFXRECT = GetFooterRect()
        Dim f As GFXFONT = FooterFont
        f.fontColor = FooterForeColor.ToOle
        'Draw Background
        If FooterBackColor <> Color.Transparent Then
            _GFX.FillRectangle(r.x, r.y, r.cx, r.cy, FooterBackColor.ToOle)
        End If
        'Draw Text
        Dim text As String
        text = FooterText
        ' The footer shows the current rule violation's description only when FooterText is empty
        ' and a violation exists; otherwise the empty text is drawn as it is.
        If String.IsNullOrEmpty(text) AndAlso DataVariable.RuleViolation IsNot Nothing Then
            text = DataVariable.RuleViolation.RuleDescription
        End If
        _GFX.DrawText2(text, r, f, GfxTextAlignment.Near, GfxTextAlignment.Center, GfxTextFormatFlags.NoWrap, GfxTextTrimming.ELLIPSIS_CHAR)

    End Sub

    Private Sub DrawAxis()
        Dim r As GFXRECT = GetAxisRect()
        'Draw Background
        If AxisBackColor <> Color.Transparent Then
            _GFX.FillRectangle(r.x, r.y, r.cx, r.cy, AxisBackColor.ToOle)
        End If
        'Draw Text
        If DataVariable.DataPointCount > 0 Then
            Dim p As ChartDataPoint
            Dim f As GFXFONT = AxisFont
            f.fontColor = AxisForeColor.ToOle
            p = DataVariable.GetDataPoint(0)
            _GFX.DrawText2(p.AxisValue, r, f, GfxTextAlignment.Near, GfxTextAlignment.Center, GfxTextFormatFlags.NoWrap, GfxTextTrimming.CHAR)
            p = DataVariable.GetDataPoint(DataVariable.DataPointCount - 1)
            _GFX.DrawText2(p.AxisValue, r, f, GfxTextAlignment.Far, GfxTextAlignment.Center, GfxTextFormatFlags.NoWrap, GfxTextTrimming.CHAR)
        End If
        'Draw Box
        If AxisForeColor <> Color.Transparent Then
            _GFX.DrawRectangle(r.x, r.y, r.cx, r.cy, 1, AxisForeColor.ToOle)
        End If
    End Sub

    Private Sub DrawLastValueBox()
        Dim r As GFXRECT = GetValueRect()
        'Draw Background
        If ValueBackColor <> Color.Transparent Then
            _GFX.FillRectangle(r.x, r.y, r.cx, r.cy, ValueBackColor.ToOle)
        End If
        'Draw Value
        Dim f As GFXFONT
        Dim text As String
        ' GetValueRect measures empty text as "NULL" so the box keeps a size, but the text
        ' actually drawn here is the formatted value as returned, even when it is empty.
        text = DataVariable.GetLastValueFormatted()
        f = ValueFont
        f.fontColor = ValueForeColor.ToOle
        _GFX.DrawText2(text, r, f, GfxTextAlignment.Center, GfxTextAlignment.Center, GfxTextFormatFlags.NoWrap, GfxTextTrimming.CHAR)
        'Box
        If ChartForeColor <> Color.Transparent Then
            _GFX.DrawRectangle(r.x, r.y, r.cx, r.cy, 1, ChartForeColor.ToOle)
        End If
    End Sub

    Private Sub DrawColorBandLabels()
        Dim r As GFXRECT = GetColorBandLabelRect()
        Dim scalemax, scalemin, scaleratio, clientheight, y As Double
        ' Half the height of a capital M gives each label a strip centred on its limit line: for a
        ' 14-pixel text height, a line at y=60 gets a label spanning 53 to 67.
        Dim halfLabelHeight As Integer = CInt(_GFX.MeasureText("M", LabelFont).cy / 2)
        ' Labels are drawn with NoClip, so this clip to the label column is what keeps text from
        ' spilling into the plot; ResetClip at the end restores drawing for later painters.
        _GFX.SetClip(r.x, r.y, r.cx, r.cy)
        GetScaleMaxMin(DataVariable, scalemax, scalemin)
        scaleratio = GetScaleRatio(r.y, r.cy, scalemax, scalemin)
        clientheight = r.cy
        'Draw TGT Label
        If DataVariable.TGT.Visible Then
            y = GetScalePoint(scaleratio, DataVariable.TGT.Value, scalemin, clientheight)
            ' Clamping pins a limit that falls off the scale to the top or bottom edge, so its
            ' label stays visible at the border instead of vanishing.
            If y < r.y Then y = r.y
            If y > r.cy Then y = r.cy
            _GFX.DrawText(DataVariable.TGT.FormattedValue, r.x, CInt(y - halfLabelHeight), r.cx, CInt(y + halfLabelHeight), LabelFont, GfxTextAlignment.Near, GfxTextAlignment.Center, GfxTextFormatFlags.NoClip, GfxTextTrimming.CHAR)
        End If

        'Draw UCL Label
        If DataVariable.UCL.Visible Then
            y = GetScalePoint(scaleratio, DataVariable.UCL.Value, scalemin, clientheight)
            If y < r.y Then y = r.y
            If y > r.cy Then y = r.cy
            _GFX.DrawText(DataVariable.UCL.FormattedValue, r.x, CInt(y - halfLabelHeight), r.cx, CInt(y + halfLabelHeight), LabelFont, GfxTextAlignment.Near, GfxTextAlignment.Center, GfxTextFormatFlags.NoClip, GfxTextTrimming.CHAR)
        End If

        'Draw USL Label
        If DataVariable.USL.Visible Then
            y = GetScalePoint(scaleratio, DataVariable.USL.Value, scalemin, clientheight)
            If y < r.y Then y = r.y
            If y > r.cy Then y = r.cy
            _GFX.DrawText(DataVariable.USL.FormattedValue, r.x, CInt(y - halfLabelHeight), r.cx, CInt(y + halfLabelHeight), LabelFont, GfxTextAlignment.Near, GfxTextAlignment.Center, GfxTextFormatFlags.NoClip, GfxTextTrimming.CHAR)
        End If
        'Draw LCL Label
        If DataVariable.LCL.Visible Then
            y = GetScalePoint(scaleratio, DataVariable.LCL.Value, scalemin, clientheight)
            If y < r.y Then y = r.y
            If y > r.cy Then y = r.cy
            _GFX.DrawText(DataVariable.LCL.FormattedValue, r.x, CInt(y - halfLabelHeight), r.cx, CInt(y + halfLabelHeight), LabelFont, GfxTextAlignment.Near, GfxTextAlignment.Center, GfxTextFormatFlags.NoClip, GfxTextTrimming.CHAR)
        End If
        'Draw LSL Label
        If DataVariable.LSL.Visible Then
            y = GetScalePoint(scaleratio, DataVariable.LSL.Value, scalemin, clientheight)
            If y < r.y Then y = r.y
            If y > r.cy Then y = r.cy
            _GFX.DrawText(DataVariable.LSL.FormattedValue, r.x, CInt(y - halfLabelHeight), r.cx, CInt(y + halfLabelHeight), LabelFont, GfxTextAlignment.Near, GfxTextAlignment.Center, GfxTextFormatFlags.NoClip, GfxTextTrimming.CHAR)
        End If
        _GFX.ResetClip()
    End Sub

    ''' <summary>
    ''' Upper bands fill from the top edge down to their limit line, and lower bands fill from their
    ''' limit line down to the bottom, in the order target, warning, control, spec. With limits
    ''' ordered normally outward from the target, each later band covers a narrower strip, so the
    ''' result is nested colored zones with the target color in the middle.
    ''' </summary>
    Private Sub DrawColorBands()
        Dim r As GFXRECT = GetColorBandsRect()
        ' The clip keeps band fills inside the plot area; it is reset before the box is outlined
        ' so the border itself is not clipped.
        _GFX.SetClip(r.x, r.y, r.cx, r.cy)
        Dim scalemax, scalemin, scaleratio, clientheight, y As Double
        'Map Control to Scale
        GetScaleMaxMin(DataVariable, scalemax, scalemin)
        scaleratio = GetScaleRatio(r.y, r.cy, scalemax, scalemin)
        clientheight = r.cy

        'Draw Upper Target Band
        If DataVariable.TGT.Visible Then
            y = GetScalePoint(scaleratio, DataVariable.TGT.Value, scalemin, clientheight)
            If y < r.y Then y = r.y
            If y > r.cy Then y = r.cy
            ' For this fill the rectangle's third and fourth values act as right and bottom edges,
            ' so this covers r.y down to the clamped line y.
            _GFX.FillRectangle(r.x, r.y, r.cx, CInt(y), ColorTranslator.ToOle(Colors.TargetColor))
        End If

        'Draw Upper Warning Band
        If DataVariable.UWL.Visible Then
            y = GetScalePoint(scaleratio, DataVariable.UWL.Value, scalemin, clientheight)
            If y < r.y Then y = r.y
            If y > r.cy Then y = r.cy
            _GFX.FillRectangle(r.x, r.y, r.cx, CInt(y), ColorTranslator.ToOle(Colors.UpperWarningColor))
        End If

        'Draw Upper Control Band
        If DataVariable.UCL.Visible Then
            y = GetScalePoint(scaleratio, DataVariable.UCL.Value, scalemin, clientheight)
            If y < r.y Then y = r.y
            If y > r.cy Then y = r.cy
            _GFX.FillRectangle(r.x, r.y, r.cx, CInt(y), ColorTranslator.ToOle(Colors.UpperControlColor))
        End If

        'Draw Upper Spec Band
        If DataVariable.USL.Visible Then
            y = GetScalePoint(scaleratio, DataVariable.USL.Value, scalemin, clientheight)
            If y < r.y Then y = r.y
            If y > r.cy Then y = r.cy
            _GFX.FillRectangle(r.x, r.y, r.cx, CInt(y), ColorTranslator.ToOle(Colors.UpperSpecColor))
        End If

        'Draw Target Band
        If DataVariable.TGT.Visible Then
            y = GetScalePoint(scaleratio, DataVariable.TGT.Value, scalemin, clientheight)
            If y < r.y Then y = r.y
            If y > r.cy Then y = r.cy
            ' Starting at the target line and running to the bottom, this repaints the lower half
            ' in the target color before the lower warning, control and spec bands narrow it from
            ' below.
            _GFX.FillRectangle(r.x, CInt(y), r.cx, r.cy, ColorTranslator.ToOle(Colors.TargetColor))
        End If

        'Draw Lower Warning Band
        If DataVariable.LWL.Visible Then
            y = GetScalePoint(scaleratio, DataVariable.LWL.Value, scalemin, clientheight)
            If y < r.y Then y = r.y
            If y > r.cy Then y = r.cy
            _GFX.FillRectangle(r.x, CInt(y), r.cx, r.cy, ColorTranslator.ToOle(Colors.LowerWarningColor))
        End If

        'Draw Lower Control Band
        If DataVariable.LCL.Visible Then
            y = GetScalePoint(scaleratio, DataVariable.LCL.Value, scalemin, clientheight)
            If y < r.y Then y = r.y
            If y > r.cy Then y = r.cy
            _GFX.FillRectangle(r.x, CInt(y), r.cx, r.cy, ColorTranslator.ToOle(Colors.LowerControlColor))
        End If

        'Draw Lower Spec Band
        If DataVariable.LSL.Visible Then
            y = GetScalePoint(scaleratio, DataVariable.LSL.Value, scalemin, clientheight)
            If y < r.y Then y = r.y
            If y > r.cy Then y = r.cy
            _GFX.FillRectangle(r.x, CInt(y), r.cx, r.cy, ColorTranslator.ToOle(Colors.LowerSpecColor))
        End If

        'Draw TGT Line
        If DataVariable.TGT.Visible Then
            y = GetScalePoint(scaleratio, DataVariable.TGT.Value, scalemin, clientheight)
            If y < r.y Then y = r.y
            If y > r.cy Then y = r.cy
            _GFX.DrawLine(r.x, CInt(y), r.cx, CInt(y), 1, ColorTranslator.ToOle(Colors.TargetLineColor))
        End If

        'Draw Average Line
        If Not Double.IsNaN(DataVariable.Average) And DataVariable.Average <> -9.0E+99 Then
            y = GetScalePoint(scaleratio, DataVariable.Average, scalemin, clientheight)
            If y < r.y Then y = r.y
            If y > r.cy Then y = r.cy
            _GFX.DrawLine(r.x, CInt(y), r.cx, CInt(y), 1, ColorTranslator.ToOle(Colors.AverageLineColor))
        End If

        'Reset Clipping
        _GFX.ResetClip()
        'Draw Box
        _GFX.DrawRectangle(r.x, r.y, r.cx, r.cy, 1, ChartForeColor.ToOle)
    End Sub

    Private Sub DrawInfoIcon()
        Dim r As GFXRECT = GetInfoRect()
        Using icon As Image = My.Resources.InfoIcon32

            _GFX.DrawImage(icon, r)
        End Using
    End Sub

    ''' <summary>
    ''' Position is the bar's lower edge on the value scale; bar i covers Position(i) up to
    ''' Position(i + 1).
    ''' </summary>
    Private Structure HistogramBarData
        Dim Position As Double
        Dim SingleFrequency As Integer
        Dim DoubleFrequency As Integer
    End Structure
    Private Sub DrawPoints()
        Dim scalemax, scalemin As Double
        GetScaleMaxMin(DataVariable, scalemax, scalemin)
        ' Population variables hold one point per index of the main variable, so the count is
        ' multiplied to estimate the total number of values for choosing the bar count; null
        ' points are still included in this estimate.
        Dim pointcount As Integer = DataVariable.DataPointCount
        If DataVariable.PopVariableCount > 0 Then
            pointcount *= DataVariable.PopVariableCount
        End If
        Const MaxBarCount As Integer = 30
        Const MinBarCount As Integer = 15
        ' One bar per ten values, clamped to 15..30: 120 values gives 12, raised to 15; 250 gives
        ' 25; 800 gives 80, cut to 30.
        Dim barcount As Integer = CInt(pointcount / 10)
        Dim maxfrequency As Integer
        If barcount < MinBarCount Then
            barcount = MinBarCount
        ElseIf barcount > MaxBarCount Then
            barcount = MaxBarCount
        End If
        ' Index 0 is unused, bars use 1..barcount, and barcount + 1 holds the upper edge of the
        ' top bar.
        Dim Bars(barcount + 1) As HistogramBarData
        Dim barwidth As Double
        barwidth = (scalemax - scalemin) / barcount
        Bars(1).Position = scalemin
        For i As Integer = 1 To barcount
            Bars(i + 1).Position = Bars(i).Position + barwidth
        Next
        ' The last edge is set to scalemax exactly, so the running sum of barwidth cannot leave
        ' the top bar short through rounding.
        Bars(barcount + 1).Position = scalemax

        'Calculate frequency
        Dim allpoints As New ArrayList
        ' Collects every non-null value from the main variable and, index by index, from each
        ' population variable into one flat list for counting.
        For index As Integer = 0 To DataVariable.DataPointCount - 1
            Dim p As ChartDataPoint = DataVariable.GetDataPoint(index)
            If Not p.IsNull Then
                allpoints.Add(p)
            End If
            If DataVariable.PopVariableCount > 0 Then
                For popindex As Integer = 0 To DataVariable.PopVariableCount - 1
                    p = DataVariable.GetPopVariable(popindex).GetDataPoint(index)
                    If Not p.IsNull Then
                        allpoints.Add(p)
                    End If
                Next
            End If
        Next

        For index As Integer = 0 To allpoints.Count - 1
            Dim p As ChartDataPoint = CType(allpoints(index), ChartDataPoint)
            'Find Bar Index to add to
            For barindex As Integer = barcount To 1 Step -1
                If p.Value > Bars(barindex).Position Then
                    Bars(barindex).SingleFrequency += 1
                    maxfrequency = Math.Max(maxfrequency, Bars(barindex).SingleFrequency)
                    Exit For
                ElseIf barindex = 1 Then
                    Bars(1).SingleFrequency += 1
                    maxfrequency = Math.Max(maxfrequency, Bars(1).SingleFrequency)
                End If
            Next
        Next

        Dim r As GFXRECT = GetColorBandsRect()
        'Adjust Horizontal boundries to make room for annotations
        r.x += 24
        r.cx -= Padding
        ' Scales so the most frequent bar spans nearly the full width, with one spare unit as
        ' margin; with no points, maxfrequency is 0 and every bar is one pixel wide.
        Dim singlebarwidth As Single = CSng((r.cx - r.x) / (maxfrequency + 1))
        Dim scaleratio As Double = GetScaleRatio(r.y, r.cy, scalemax, scalemin)


        Dim barfillcolor As Integer = Colors.ChartLineColor.ToOle
        Dim baroutlinecolor As Integer = Colors.ChartPointColor.ToOle
        Dim x, y, w, h As Single
        For barindex As Integer = 1 To barcount
            x = r.x
            ' w is the bar's right edge as a coordinate, not a width, matching the edge-style
            ' rectangles used throughout.
            w = r.x + singlebarwidth * Bars(barindex).SingleFrequency + 1
            ' The top of the bar comes from the upper edge Bars(barindex + 1), and the bottom from
            ' its own lower edge Bars(barindex).
            y = CSng(GetScalePoint(scaleratio, Bars(barindex + 1).Position, scalemin, r.cy))
            h = CSng(GetScalePoint(scaleratio, Bars(barindex).Position, scalemin, r.cy))
            _GFX.FillRectangle(CInt(x), CInt(y), CInt(w), CInt(h), barfillcolor)
            _GFX.DrawRectangle(CInt(x), CInt(y), CInt(w), CInt(h), 1, baroutlinecolor)
        Next

        'Draw Constraints
        'Restore Horizontal boundries
        r.x -= 24
        Dim yy, hh As Single
        'Calculate Boundries
        yy = CSng(GetScalePoint(scaleratio, DataVariable.CalculatedUCL, scalemin, r.cy))
        hh = CSng(GetScalePoint(scaleratio, DataVariable.CalculatedLCL, scalemin, r.cy))
        If yy < r.y Then yy = r.y
        If hh > r.cy Then hh = r.cy
        'Calculated Points
        x = r.x + 8
        w = x + 8
        _GFX.FillRectangle(CInt(x), CInt(yy), CInt(w), CInt(hh), Colors.ChartLineColor.ToOle)
        'Average
        If Not Double.IsNaN(DataVariable.Average) And DataVariable.Average <> -9.0E+99 Then
            yy = CSng(GetScalePoint(scaleratio, DataVariable.Average, scalemin, r.cy))
            ' The average and target marks are short ticks across the calculated-limits strip
            ' only; the full-width lines were already drawn by DrawColorBands.
            _GFX.DrawLine(CInt(x), CInt(yy), CInt(w), CInt(yy), 1, Colors.AverageLineColor.ToOle)
        End If
        'TGT
        If DataVariable.TGT.Visible Then
            yy = CSng(GetScalePoint(scaleratio, DataVariable.TGT.Value, scalemin, r.cy))
            _GFX.DrawLine(CInt(x), CInt(yy), CInt(w), CInt(yy), 1, Colors.TargetLineColor.ToOle)
        End If
    End Sub

    ''' <summary>
    ''' Starts from the inner rectangle inset by Padding, then moves the top down by one header line
    ''' plus Padding, pulls the right edge in by the widest band label, and lifts the bottom by one
    ''' axis line plus Padding. Each step applies only when that element is shown.
    ''' </summary>
    Public Function GetColorBandsRect() As GFXRECT
        Dim r As GFXRECT = GetInnerChartRect()
        GetColorBandsRect.x = r.x + Me.Padding
        GetColorBandsRect.y = r.y + Me.Padding
        If ShowHeader = True Then
            GetColorBandsRect.y += _GFX.MeasureText("M", HeaderFont).cy + Me.Padding
        End If
        GetColorBandsRect.cx = r.cx - Me.Padding

        If ShowBandLabels = True Then
            GetColorBandsRect.cx = r.cx - Me.Padding - GetMaxBandLabelWidth()
        End If

        GetColorBandsRect.cy = r.cy - Me.Padding
        If ShowAxisBox = True Then
            GetColorBandsRect.cy = GetColorBandsRect.cy - _GFX.MeasureText("M", AxisFont).cy - Me.Padding
        End If
    End Function
    Public Function GetMaxBandLabelWidth() As Integer
        ' Only the five labelled limits are measured (warning limits get no label). The outer Max
        ' with 0 keeps the width non-negative.
        Return Math.Max(0, _
                        Math.Max(_GFX.MeasureText(DataVariable.USL.FormattedValue, LabelFont).cx, _
                        Math.Max(_GFX.MeasureText(DataVariable.UCL.FormattedValue, LabelFont).cx, _
                        Math.Max(_GFX.MeasureText(DataVariable.TGT.FormattedValue, LabelFont).cx, _
                        Math.Max(_GFX.MeasureText(DataVariable.LCL.FormattedValue, LabelFont).cx, _
                                 _GFX.MeasureText(DataVariable.LSL.FormattedValue, LabelFont).cx)))))
    End Function
    Public Function GetColorBandLabelRect() As GFXRECT
        Dim r, ColorBandsRect As GFXRECT
        ColorBandsRect = GetColorBandsRect()
        ' The label column starts Padding to the right of the bands' right edge and is exactly as
        ' wide as the widest label, sharing the bands' top and bottom.
        r.x = ColorBandsRect.cx + Me.Padding
        r.y = ColorBandsRect.y
        r.cx = r.x + GetMaxBandLabelWidth()
        r.cy = ColorBandsRect.cy
        Return r
    End Function

    ''' <summary>
    ''' In every rectangle built here, cx and cy are right and bottom coordinates, not sizes: a 200
    ''' by 150 chart gives (0, 0, 199, 149).
    ''' </summary>
    Public Function GetOuterChartRect() As GFXRECT
        Dim r As GFXRECT
        r.x = 0
        r.y = 0
        r.cx = _Width - 1
        r.cy = _Height - 1
        Return r
    End Function
    ''' <summary>
    ''' With Padding 4 the 200 by 150 example becomes (4, 4, 195, 145).
    ''' </summary>
    Public Function GetInnerChartRect() As GFXRECT
        Dim r As GFXRECT = GetOuterChartRect()
        r.x += Me.Padding
        r.y += Me.Padding
        r.cx -= Me.Padding
        r.cy -= Me.Padding
        Return r
    End Function
    Public Function GetHeaderRect() As GFXRECT
        Dim r As GFXRECT, rr As GFXRECT
        rr = GetInnerChartRect()

        r.x = rr.x + Me.Padding
        r.y = rr.y + Me.Padding
        r.cx = rr.cx - Me.Padding
        ' The header height is one measured line of the header font plus Padding, the same amount
        ' GetColorBandsRect pushes the bands down.
        r.cy = r.y + _GFX.MeasureText("M", HeaderFont).cy + Me.Padding
        Return r
    End Function
    Public Function GetAxisRect() As GFXRECT
        Dim r As GFXRECT
        Dim ColorRect As GFXRECT = GetColorBandsRect()
        r.x = ColorRect.x
        ' Placed Padding below the bands and one axis-font line tall, spanning the bands' width.
        r.y = ColorRect.cy + Me.Padding
        r.cx = ColorRect.cx
        r.cy = r.y + _GFX.MeasureText("M", AxisFont).cy
        Return r
    End Function
    Public Function GetFooterRect() As GFXRECT
        Dim r, AxisRect, ValueRect As GFXRECT
        AxisRect = GetAxisRect()
        ValueRect = GetValueRect()

        ' The footer shares the axis row's top and bottom and runs from the axis's left edge to
        ' Padding short of the value box's left edge.
        r.x = AxisRect.x
        r.y = AxisRect.y
        r.cx = ValueRect.x - Me.Padding
        r.cy = AxisRect.cy

        Return r
    End Function
    Public Function GetValueRect() As GFXRECT
        Dim r, AxisRect, textrect As GFXRECT
        AxisRect = GetAxisRect()
        Dim lastvaluetext As String = DataVariable.GetLastValueFormatted()
        ' Measuring "NULL" for an empty value keeps the box from collapsing to zero width, so
        ' GetFooterRect still gets a usable right limit.
        If String.IsNullOrEmpty(lastvaluetext) Then lastvaluetext = "NULL"
        textrect = _GFX.MeasureText(lastvaluetext, ValueFont)
        r.y = AxisRect.cy + Me.Padding
        r.cy = r.y + textrect.cy
        ' Right-aligned to the axis's right edge and sized to the measured text, one Padding below
        ' the axis row.
        r.x = AxisRect.cx - textrect.cx
        r.cx = AxisRect.cx
        Return r
    End Function

    Public Function GetInfoRect() As GFXRECT
        Dim r, rr As GFXRECT
        rr = GetInnerChartRect()
        ' A 24 by 24 square in the top-right corner of the inner rectangle; this is the same area
        ' where the header text runs.
        r.x = rr.cx - 24
        r.y = rr.y
        r.cx = r.x + 24
        r.cy = r.y + 24
        Return r
    End Function

    ''' <summary>
    ''' The Save methods export whatever the wrapper last drew, so they must follow Draw; the 95
    ''' passed by the PNG and JPG variants goes straight to the wrapper.
    ''' </summary>
    Public Sub SaveBmp(ByVal stream As Stream)
        _GFX.SaveBMP(stream)
    End Sub
    Public Sub SavePng(ByVal stream As Stream)
        _GFX.SavePNG(stream, 95)
    End Sub
    Public Sub SaveJpg(ByVal stream As Stream)
        _GFX.SaveJPG(stream, 95)
    End Sub

    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The chart treats the last wrapper given to Draw as its own and disposes it, so a caller
        ' must not keep using that wrapper after disposing the chart.
        If Not Me.disposedValue Then
            If disposing Then
                If _GFX IsNot Nothing Then
                    _GFX.Dispose()
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
    End Sub
#End Region


End Class
