' Renders a process control chart for one ChartVariable onto a GraphicsWrapper, and publishes the
' layout rectangles it uses. Draw stores the wrapper, paints the background and then calls the
' private Draw routines in a fixed order. Each routine asks a Get*Rect function for its area, and
' those functions derive from one another, starting at the inner chart rectangle and using text
' measured through the stored wrapper. Bands, labels and points all turn values into y positions
' through the same GetScaleMaxMin, GetScaleRatio and GetScalePoint inputs, so they line up. The
' stored wrapper is also used by the Save methods and is disposed with the chart.
Imports System.Drawing
''' <summary>
''' Exposes the class to COM under the three fixed identifiers declared below; registered COM
''' clients find the class by these values, so they must stay unchanged.
''' </summary>
<ComClass(ControlChart.ClassId, ControlChart.InterfaceId, ControlChart.EventsId)> _
Public Class ControlChart
    Implements IDisposable
    Public Const ClassId As String = "86e280a5-e5b1-4daf-ad64-4b5487d3dc34"
    Public Const InterfaceId As String = "29f74789-ff11-464c-b42e-e8aee5fe76de"
    Public Const EventsId As String = "d8135b8e-aedf-4f8f-b10f-320a2b65f9ce"

    Private _ChartBackColor As Color
    Private _ChartForeColor As Color


    Private _AxisBackColor As Color
    Private _AxisForeColor As Color

    Private _RuleBackColor As Color
    Private _RuleForeColor As Color

    Private _ValueBackColor As Color
    Private _ValueForeColor As Color

    Private _HeaderBackColor As Color
    Private _HeaderForeColor As Color

    Private _FooterBackColor As Color
    Private _FooterForeColor As Color

    Private _ShowTickMarks As Boolean
    Private _ShowHeader As Boolean
    Private _ShowFooter As Boolean
    Private _ShowAxisBox As Boolean
    Private _ShowRuleViolationBox As Boolean
    Private _ShowBandLabels As Boolean
    Private _ShowLastValueBox As Boolean
    Private _ShowInfoIcon As Boolean
    Private _ShowRangeChart As Boolean

    Private _HeaderText As String
    Private _FooterText As String

    Private _HeaderFont As GFXFONT
    Private _FooterFont As GFXFONT
    Private _LabelFont As GFXFONT
    Private _AxisFont As GFXFONT
    Private _RuleFont As GFXFONT
    Private _ValueFont As GFXFONT

    Private _Width As Integer
    Private _Height As Integer
    ''' <summary>
    ''' Gap in drawing units used at every layout step: between the outer and inner rectangles,
    ''' around the header, and between the bands, axis, rule box and value box. It defaults to 4.
    ''' </summary>
    Private _Padding As Integer = 4

    Private _DataVariable As ChartVariable
    Private _Colors As ChartColors
    ''' <summary>
    ''' Assigned by Draw and then read by every layout function, every drawing routine and the Save
    ''' methods. It is Nothing until the first Draw, so none of those may be called before it.
    ''' </summary>
    Private _GFX As GraphicsWrapper

    ''' <summary>
    ''' Reallocated by DrawPoints on every draw, with one slot per data point.
    ''' </summary>
    Private _PointArray() As ChartDataPointCoordinate

    ''' <summary>
    ''' The fore colours and ShowTickMarks are not set here and keep their type defaults, so the
    ''' plain axis box rather than tick marks is drawn until ShowTickMarks is turned on.
    ''' </summary>
    Sub New()
        _ChartBackColor = Color.LightGoldenrodYellow
        _ChartForeColor = Color.Black

        _HeaderBackColor = Color.Transparent
        _FooterBackColor = Color.Transparent

        _ValueBackColor = Color.Transparent

        _RuleBackColor = Color.White

        _AxisBackColor = Color.White

        _ShowHeader = True
        _ShowAxisBox = True
        _ShowBandLabels = True
        _ShowRuleViolationBox = True
        _ShowFooter = True
        _ShowLastValueBox = True
        _ShowInfoIcon = True
        _ShowRangeChart = False

        _HeaderFont = System.Drawing.SystemFonts.DefaultFont.ToGFXFONT
        _AxisFont = System.Drawing.SystemFonts.DefaultFont.ToGFXFONT
        _RuleFont = System.Drawing.SystemFonts.DefaultFont.ToGFXFONT
        _LabelFont = System.Drawing.SystemFonts.DefaultFont.ToGFXFONT
        _FooterFont = System.Drawing.SystemFonts.DefaultFont.ToGFXFONT
        _ValueFont = System.Drawing.SystemFonts.DefaultFont.ToGFXFONT
    End Sub

    Public Property ChartBackColor() As Color
        Get
            Return Me._ChartBackColor
        End Get
        Set(ByVal value As Color)
            Me._ChartBackColor = value
        End Set
    End Property

    Public Property ChartForeColor() As Color
        Get
            Return Me._ChartForeColor
        End Get
        Set(ByVal value As Color)
            Me._ChartForeColor = value
        End Set
    End Property

    Public Property AxisBackColor() As Color
        Get
            Return Me._AxisBackColor
        End Get
        Set(ByVal value As Color)
            Me._AxisBackColor = value
        End Set
    End Property

    Public Property AxisForeColor() As Color
        Get
            Return Me._AxisForeColor
        End Get
        Set(ByVal value As Color)
            Me._AxisForeColor = value
        End Set
    End Property
    Public Property RuleBackColor() As Color
        Get
            Return Me._RuleBackColor
        End Get
        Set(ByVal value As Color)
            Me._RuleBackColor = value
        End Set
    End Property

    Public Property RuleForeColor() As Color
        Get
            Return Me._RuleForeColor
        End Get
        Set(ByVal value As Color)
            Me._RuleForeColor = value
        End Set
    End Property

    Public Property ValueBackColor() As Color
        Get
            Return Me._ValueBackColor
        End Get
        Set(ByVal value As Color)
            Me._ValueBackColor = value
        End Set
    End Property

    Public Property ValueForeColor() As Color
        Get
            Return Me._ValueForeColor
        End Get
        Set(ByVal value As Color)
            Me._ValueForeColor = value
        End Set
    End Property

    Public Property FooterBackColor() As Color
        Get
            Return Me._FooterBackColor
        End Get
        Set(ByVal value As Color)
            Me._FooterBackColor = value
        End Set
    End Property

    Public Property FooterForeColor() As Color
        Get
            Return Me._FooterForeColor
        End Get
        Set(ByVal value As Color)
            Me._FooterForeColor = value
        End Set
    End Property

    Public Property HeaderBackColor() As Color
        Get
            Return Me._HeaderBackColor
        End Get
        Set(ByVal value As Color)
            Me._HeaderBackColor = value
        End Set
    End Property

    Public Property HeaderForeColor() As Color
        Get
            Return Me._HeaderForeColor
        End Get
        Set(ByVal value As Color)
            Me._HeaderForeColor = value
        End Set
    End Property

    Public Property ShowInfoIcon() As Boolean
        Get
            Return Me._ShowInfoIcon
        End Get
        Set(ByVal value As Boolean)
            Me._ShowInfoIcon = value
        End Set
    End Property

    Public Property ShowHeader() As Boolean
        Get
            Return Me._ShowHeader
        End Get
        Set(ByVal value As Boolean)
            Me._ShowHeader = value
        End Set
    End Property

    Public Property ShowFooter() As Boolean
        Get
            Return Me._ShowFooter
        End Get
        Set(ByVal value As Boolean)
            Me._ShowFooter = value
        End Set
    End Property

    Public Property ShowAxisBox() As Boolean
        Get
            Return Me._ShowAxisBox
        End Get
        Set(ByVal value As Boolean)
            Me._ShowAxisBox = value
        End Set
    End Property

    Public Property ShowRuleViolationBox() As Boolean
        Get
            Return Me._ShowRuleViolationBox
        End Get
        Set(ByVal value As Boolean)
            Me._ShowRuleViolationBox = value
        End Set
    End Property

    Public Property ShowBandLabels() As Boolean
        Get
            Return Me._ShowBandLabels
        End Get
        Set(ByVal value As Boolean)
            Me._ShowBandLabels = value
        End Set
    End Property

    Public Property ShowLastValueBox() As Boolean
        Get
            Return Me._ShowLastValueBox
        End Get
        Set(ByVal value As Boolean)
            Me._ShowLastValueBox = value
        End Set
    End Property

    Public Property ShowRangeChart() As Boolean
        Get
            Return Me._ShowRangeChart
        End Get
        Set(ByVal value As Boolean)
            Me._ShowRangeChart = value
        End Set
    End Property

    Public Property ShowTickMarks() As Boolean
        Get
            Return Me._ShowTickMarks
        End Get
        Set(ByVal value As Boolean)
            Me._ShowTickMarks = value
        End Set
    End Property

    Public Property DataVariable() As ChartVariable
        Get
            Return Me._DataVariable
        End Get
        Set(ByVal value As ChartVariable)
            Me._DataVariable = value
        End Set
    End Property

    ''' <summary>
    ''' Creates an empty ChartColors on first read, so the drawing routines can read band and line
    ''' colours without a null check even when the caller never assigned one.
    ''' </summary>
    Public Property Colors() As ChartColors
        Get
            If Me._Colors Is Nothing Then
                Me._Colors = New ChartColors
            End If
            Return Me._Colors
        End Get
        Set(ByVal value As ChartColors)
            Me._Colors = value
        End Set
    End Property

    ''' <summary>
    ''' Every Get*Rect function adds or subtracts this value, so changing it moves all regions of
    ''' the chart at once.
    ''' </summary>
    Public Property Padding() As Integer
        Get
            Return Me._Padding
        End Get
        Set(ByVal value As Integer)
            Me._Padding = value
        End Set
    End Property

    ''' <summary>
    ''' GetOuterChartRect turns this into a right edge of Width - 1. It must be set before Draw,
    ''' otherwise the background fill and every derived rectangle have zero or negative extent.
    ''' </summary>
    Public Property Width() As Integer
        Get
            Return Me._Width
        End Get
        Set(ByVal value As Integer)
            Me._Width = value
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Return _Height
        End Get
        Set(ByVal value As Integer)
            _Height = value
        End Set
    End Property

    Public Property HeaderText() As String
        Get
            Return Me._HeaderText
        End Get
        Set(ByVal value As String)
            Me._HeaderText = value
        End Set
    End Property

    Public Property HeaderFont() As GFXFONT
        Get
            Return Me._HeaderFont
        End Get
        Set(ByVal value As GFXFONT)
            Me._HeaderFont = value
        End Set
    End Property

    Public Property FooterFont() As GFXFONT
        Get
            Return Me._FooterFont
        End Get
        Set(ByVal value As GFXFONT)
            Me._FooterFont = value
        End Set
    End Property

    Public Property LabelFont() As GFXFONT
        Get
            Return Me._LabelFont
        End Get
        Set(ByVal value As GFXFONT)
            Me._LabelFont = value
        End Set
    End Property

    Public Property FooterText() As String
        Get
            Return Me._FooterText
        End Get
        Set(ByVal value As String)
            Me._FooterText = value
        End Set
    End Property

    Public Property AxisFont() As GFXFONT
        Get
            Return Me._AxisFont
        End Get
        Set(ByVal value As GFXFONT)
            Me._AxisFont = value
        End Set
    End Property

    Public Property ValueFont() As GFXFONT
        Get
            Return Me._ValueFont
        End Get
        Set(ByVal value As GFXFONT)
            Me._ValueFont = value
        End Set
    End Property

    Public Property RuleFont() As GFXFONT
        Get
            Return Me._RuleFont
        End Get
        Set(ByVal value As GFXFONT)
            Me._RuleFont = value
        End Set
    End Property

    ''' <summary>
    ''' Paints the whole chart in layers. The background comes first, then the header and icon, then
    ''' the colour bands, band labels, points and range chart, then the axis, rule box, value box
    ''' and footer. Later layers cover earlier ones where they overlap. DataVariable must be set
    ''' before this is called, because most steps read it.
    ''' </summary>
    Public Sub Draw(ByVal gfx As GraphicsWrapper)
        ' The wrapper is stored before any drawing, because every Get*Rect function measures text
        ' through _GFX.
        Me._GFX = gfx
        Me._GFX.FillRectangle(0, 0, Me._Width, Me._Height, ChartBackColor.ToOle)
        If ShowHeader Then
            DrawHeader()
        End If
        If ShowInfoIcon Then
            DrawInfoIcon()
        End If
        ' The bands are always drawn, and they are drawn before DrawPoints so that the lines and
        ' markers sit on top of the band colours.
        DrawColorBands()
        If ShowBandLabels Then
            DrawColorBandLabels()
        End If
        ' DrawPoints stores each point's X position, and DrawAxisTickMarks later reads it back, so
        ' this call must stay ahead of the tick marks.
        DrawPoints()
        If ShowRangeChart Then
            DrawRangeChart()
        End If
        ' Tick marks and the axis box exclude each other. When both flags are set, only the tick
        ' marks are drawn.
        If ShowTickMarks Then
            DrawAxisTickMarks()
        ElseIf ShowAxisBox Then
            DrawAxis()
        End If
        ' The rule box is drawn only while the variable has a RuleViolation. Because And evaluates
        ' both sides, DataVariable is read here even when the box is switched off.
        If ShowRuleViolationBox And Me.DataVariable.RuleViolation IsNot Nothing Then
            DrawRuleViolation()
        End If
        If ShowLastValueBox Then
            DrawLastValueBox()
        End If
        If ShowFooter Then
            DrawFooter()
        End If
    End Sub

    ''' <summary>
    ''' Fills the header strip only when its back colour is not Transparent. It then draws one line
    ''' of text, left-aligned and vertically centred, and cuts it with an ellipsis when it is too
    ''' wide.
    ''' </summary>
    Private Sub DrawHeader()
        Dim rect As GFXRECT
        Dim fnt As GFXFONT
        Dim text As String

        rect = Me.GetHeaderRect()
        fnt = Me.HeaderFont
        fnt.fontColor = Me.HeaderForeColor.ToOle
        If Not Me.HeaderBackColor = Color.Transparent Then
            Me._GFX.FillRectangle(rect.x, rect.y, rect.cx, rect.cy, Me.HeaderBackColor.ToOle)
        End If
        text = Me.HeaderText
        ' An empty or Nothing HeaderText falls back to the variable's DisplayName, so a header
        ' always shows something once DataVariable is set.
        If String.IsNullOrEmpty(text) Then
            text = Me.DataVariable.DisplayName
        End If

        '
        ' Draw the header text.
        _GFX.DrawText2(text, rect, fnt, GfxTextAlignment.Near, GfxTextAlignment.Center, GfxTextFormatFlags.NoWrap, GfxTextTrimming.ELLIPSIS_CHAR)
    End Sub

    ''' <summary>
    ''' Uses the same layout and drawing pattern as DrawHeader, in the strip between the rule box
    ''' and the value box along the bottom edge.
    ''' </summary>
    Private Sub DrawFooter()
        Dim rect As GFXRECT
        Dim fnt As GFXFONT
        Dim text As String

        rect = Me.GetFooterRect()
        fnt = Me.FooterFont
        fnt.fontColor = Me.FooterForeColor.ToOle
        If Not Me.FooterBackColor = Color.Transparent Then
            Me._GFX.FillRectangle(rect.x, rect.y, rect.cx, rect.cy, Me.FooterBackColor.ToOle)
        End If
        text = Me.FooterText
        ' When FooterText is empty, the footer shows the current rule violation's description.
        ' With no violation, the empty value is passed to DrawText2 unchanged.
        If String.IsNullOrEmpty(text) Then
            If Me.DataVariable.RuleViolation IsNot Nothing Then
                text = Me.DataVariable.RuleViolation.RuleDescription
            End If
        End If

        '
        ' Draw the footer text.
        _GFX.DrawText2(text, rect, fnt, GfxTextAlignment.Near, GfxTextAlignment.Center, GfxTextFormatFlags.NoWrap, GfxTextTrimming.ELLIPSIS_CHAR)
    End Sub

    ''' <summary>
    ''' Draws a one-line box under the colour bands, with the first point's axis value at the left
    ''' end and the last point's at the right end. Draw uses it only when tick marks are off.
    ''' </summary>
    Private Sub DrawAxis()

        Dim axisRect As GFXRECT
        Dim charRect As GFXRECT
        Dim cdp As ChartDataPoint

        '
        ' Get the bounds of the actual color band section to use for measurement purposes.
        charRect = GetColorBandsRect()

        '
        ' Get the font for the axis.
        Dim fnt As GFXFONT

        '
        ' Set up the rectangle for the axis.
        axisRect.y = charRect.cy + Me.Padding
        ' The box spans the same horizontal range as the band rectangle. Its top, set just above,
        ' lies Padding below the band bottom, and its bottom is one M-height lower.
        axisRect.x = charRect.x
        axisRect.cx = charRect.cx

        '
        ' Get the height of an M to base the the axis band height.
        axisRect.cy = axisRect.y + _GFX.MeasureText("M", Me.AxisFont).cy

        '
        ' Paint the axis background.
        If Me.AxisBackColor <> Color.Transparent Then
            ' For example, with bands ending at y 300, Padding 4 and an M height of 13, the box
            ' runs from y 304 to 317 before it is filled.
            _GFX.FillRectangle(axisRect.x, axisRect.y, axisRect.cx, axisRect.cy, Me.AxisBackColor.ToOle)
        End If

        ' With no data points, only the background and border are drawn, and no axis text appears.
        If Me.DataVariable.DataPointCount > 0 Then

            '
            ' Get the axis values to the left hand and right hand side of the bar
            fnt = Me.AxisFont
            fnt.fontColor = Me.AxisForeColor.ToOle

            '
            ' Draw the first and last axis values
            cdp = Me.DataVariable.GetDataPoint(0)
            ' The first point's value is left-aligned and the last point's value is right-aligned
            ' in the same rectangle. When there is a single point, the same text appears at both
            ' ends.
            _GFX.DrawText2(cdp.AxisValue, _
                           axisRect, fnt, _
                           GfxTextAlignment.Near, _
                           GfxTextAlignment.Center, _
                           GfxTextFormatFlags.NoWrap, _
                           GfxTextTrimming.CHAR)

            cdp = Me.DataVariable.GetDataPoint(Me.DataVariable.DataPointCount - 1)
            _GFX.DrawText2(cdp.AxisValue, _
                           axisRect, fnt, _
                           GfxTextAlignment.Far, _
                           GfxTextAlignment.Center, _
                           GfxTextFormatFlags.NoWrap, _
                           GfxTextTrimming.CHAR)
        End If
        '
        ' If there was a specified color for the axis boundary then draw that now.
        If Me.AxisForeColor <> Color.Transparent Then
            ' The border uses the fore colour, which doubles as the text colour above. It is
            ' skipped when that colour is Transparent.
            _GFX.DrawRectangle(axisRect.x, axisRect.y, axisRect.cx, axisRect.cy, 1, Me.AxisForeColor.ToOle)
        End If
    End Sub


    ''' <summary>
    ''' Draws a short vertical tick under each data point and a rotated axis label under every fifth
    ''' one. The positions come from the X values that DrawPoints stored earlier in the same Draw.
    ''' </summary>
    Private Sub DrawAxisTickMarks()

        Dim axisRect As GFXRECT
        Dim tickRect As GFXRECT
        Dim rect As GFXRECT
        Dim cdp As ChartDataPoint
        Dim idx As Integer

        Dim axisVal As String
        Dim y1 As Integer

        Dim sz As Integer


        ' Without data points, nothing at all is drawn, not even the axis line area.
        If Me.DataVariable.DataPointCount <> 0 Then
            axisRect = Me.GetAxisRect()
            ' Ticks hang down from the top of the axis rectangle. GetAxisRect has made that
            ' rectangle tall enough for the widest rotated label.
            tickRect.y = axisRect.y

            y1 = axisRect.y + 6
            ' sz is half the M height. Each label box is 2 * sz wide and centred on its point's X.
            sz = _GFX.MeasureText("M", Me.AxisFont).cy / 2
            For idx = 0 To Me.DataVariable.DataPointCount - 1

                cdp = Me.DataVariable.GetDataPoint(idx)
                ' Points 0, 5, 10 and so on get a 6-unit tick and a label. All other points get a
                ' 4-unit tick and no label.
                If idx Mod 5 = 0 Then
                    axisVal = cdp.AxisValue
                    '
                    ' Draw the axis value below the axis line at the same x value
                    rect.x = cdp.X - sz
                    rect.y = y1
                    rect.cx = rect.x + (sz * 2)
                    rect.cy = axisRect.cy + 6
                    _GFX.DrawLine(cdp.X, tickRect.y, cdp.X, tickRect.y + 6, 1, 0)
                    ' The label is drawn vertically, so its length runs down the page. This is why
                    ' GetAxisRect reserves height equal to the widest measured label width.
                    _GFX.DrawText2(axisVal, rect, Me.AxisFont, _
                             GfxTextAlignment.Near, _
                             GfxTextAlignment.Near, _
                             GfxTextFormatFlags.DirectionVertical, _
                             GfxTextTrimming.NONE)

                Else
                    _GFX.DrawLine(cdp.X, tickRect.y, cdp.X, tickRect.y + 4, 1, 0)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Draws the rule name centred in the small box at the bottom-left corner of the chart, on the
    ''' rule back colour. A border is added only when a violation exists.
    ''' </summary>
    Private Sub DrawRuleViolation()
        Dim rect As GFXRECT
        Dim fnt As GFXFONT

        rect = Me.GetRuleRect()
        If Me.RuleBackColor <> Color.Transparent Then
            Me._GFX.FillRectangle(rect.x, rect.y, rect.cx, rect.cy, Me.RuleBackColor.ToOle)
        End If
        ' Draw already calls this routine only when a violation exists; this test also keeps the
        ' routine itself from reading a missing violation.
        If Me.DataVariable.RuleViolation IsNot Nothing Then
            fnt = Me.RuleFont
            fnt.fontColor = Me.RuleForeColor.ToOle
            _GFX.DrawText2(Me.DataVariable.RuleViolation.RuleName, rect, fnt, _
                           GfxTextAlignment.Center, _
                           GfxTextAlignment.Center, _
                           GfxTextFormatFlags.NoWrap, _
                           GfxTextTrimming.CHAR)
            _GFX.DrawRectangle(rect.x, rect.y, rect.cx, rect.cy, 1, Me.ChartForeColor.ToOle)
        End If
    End Sub

    ''' <summary>
    ''' Shows the variable's last value, formatted, centred in a box sized to that text in the
    ''' bottom-right corner, with a border in the chart fore colour.
    ''' </summary>
    Private Sub DrawLastValueBox()

        Dim rect As GFXRECT
        Dim Text As String
        Dim fnt As GFXFONT
        rect = Me.GetValueRect()
        If Me.ValueBackColor <> Color.Transparent Then
            Me._GFX.FillRectangle(rect.x, rect.y, rect.cx, rect.cy, Me.ValueBackColor.ToOle)
        End If
        ' GetValueRect measures the text "NULL" when this string is empty, so an empty value still
        ' gets a box of that width.
        Text = DataVariable.GetLastValueFormatted
        fnt = Me.ValueFont
        fnt.fontColor = Me.ValueForeColor.ToOle
        _GFX.DrawText2(Text, rect, fnt, _
                       GfxTextAlignment.Center, _
                       GfxTextAlignment.Center, _
                       GfxTextFormatFlags.NoWrap, _
                       GfxTextTrimming.CHAR)
        '
        ' Draw the border of the value box, if it is not transparent.
        If Me.ChartForeColor <> Color.Transparent Then
            _GFX.DrawRectangle(rect.x, rect.y, rect.cx, rect.cy, 1, Me.ChartForeColor.ToOle)
        End If
    End Sub

    ''' <summary>
    ''' Writes the labels for the target, control and specification levels in the strip to the right
    ''' of the bands. Each label is centred vertically on the y position of its level.
    ''' </summary>
    Private Sub DrawColorBandLabels()
        Dim labelRect As GFXRECT
        Dim chartRect As GFXRECT
        Dim scaleMax As Double
        Dim scaleMin As Double
        Dim xRatio As Double
        Dim xHeight As Double
        Dim yCord As Double
        Dim halfLabelHeight As Integer

        labelRect = Me.GetColorBandLabelRect()
        chartRect = Me.GetColorBandsRect()

        '
        ' is probably the same as the Color Bar Rect, but just to make sure.
        labelRect.y = chartRect.y
        labelRect.cy = chartRect.cy
        ' Half an M height is placed above and below each level's y, which gives every label box
        ' one text line of height.
        halfLabelHeight = _GFX.MeasureText("M", LabelFont).cy / 2

        '
        ' Limit the drawing to inside the label rect.
        _GFX.SetClip(labelRect.x, labelRect.y, labelRect.cx, labelRect.cy)

        GetScaleMaxMin(Me.DataVariable, scaleMax, scaleMin)
        xRatio = GetScaleRatio(labelRect.y, labelRect.cy, scaleMax, scaleMin)
        xHeight = labelRect.cy

        ' Only TGT, UCL, USL, LCL and LSL get labels; the warning levels are coloured but not
        ' labelled. A level off the scale is clamped to the top or bottom of the strip, so its
        ' label stays visible at the edge.
        If Me.DataVariable.TGT.Visible Then
            yCord = GetScalePoint(xRatio, Me.DataVariable.TGT.Value, scaleMin, xHeight)
            If yCord < labelRect.y Then
                yCord = labelRect.y
            End If
            If yCord > labelRect.cy Then
                yCord = labelRect.cy
            End If
            _GFX.DrawText(Me.DataVariable.TGT.Label, _
                              labelRect.x, _
                              yCord - halfLabelHeight, _
                              labelRect.cx, _
                              yCord + halfLabelHeight, LabelFont, _
                              GfxTextAlignment.Near, _
                              GfxTextAlignment.Center, _
                              GfxTextFormatFlags.NoClip, _
                              GfxTextTrimming.CHAR)
        End If

        If Me.DataVariable.UCL.Visible Then
            yCord = GetScalePoint(xRatio, Me.DataVariable.UCL.Value, scaleMin, xHeight)
            If yCord < labelRect.y Then
                yCord = labelRect.y
            End If
            If yCord > labelRect.cy Then
                yCord = labelRect.cy
            End If
            _GFX.DrawText(Me.DataVariable.UCL.Label, _
                              labelRect.x, _
                              yCord - halfLabelHeight, _
                              labelRect.cx, _
                              yCord + halfLabelHeight, LabelFont, _
                              GfxTextAlignment.Near, _
                              GfxTextAlignment.Center, _
                              GfxTextFormatFlags.NoClip, _
                              GfxTextTrimming.CHAR)
        End If

        If Me.DataVariable.USL.Visible Then
            yCord = GetScalePoint(xRatio, Me.DataVariable.USL.Value, scaleMin, xHeight)
            If yCord < labelRect.y Then
                yCord = labelRect.y
            End If
            If yCord > labelRect.cy Then
                yCord = labelRect.cy
            End If
            _GFX.DrawText(Me.DataVariable.USL.Label, _
                              labelRect.x, _
                              yCord - halfLabelHeight, _
                              labelRect.cx, _
                              yCord + halfLabelHeight, LabelFont, _
                              GfxTextAlignment.Near, _
                              GfxTextAlignment.Center, _
                              GfxTextFormatFlags.NoClip, _
                              GfxTextTrimming.CHAR)
        End If

        If Me.DataVariable.LCL.Visible Then
            yCord = GetScalePoint(xRatio, Me.DataVariable.LCL.Value, scaleMin, xHeight)
            If yCord < labelRect.y Then
                yCord = labelRect.y
            End If
            If yCord > labelRect.cy Then
                yCord = labelRect.cy
            End If
            _GFX.DrawText(Me.DataVariable.LCL.Label, _
                              labelRect.x, _
                              yCord - halfLabelHeight, _
                              labelRect.cx, _
                              yCord + halfLabelHeight, LabelFont, _
                              GfxTextAlignment.Near, _
                              GfxTextAlignment.Center, _
                              GfxTextFormatFlags.NoClip, _
                              GfxTextTrimming.CHAR)
        End If

        If Me.DataVariable.LSL.Visible Then
            yCord = GetScalePoint(xRatio, Me.DataVariable.LSL.Value, scaleMin, xHeight)
            If yCord < labelRect.y Then
                yCord = labelRect.y
            End If
            If yCord > labelRect.cy Then
                yCord = labelRect.cy
            End If
            _GFX.DrawText(Me.DataVariable.LSL.Label, _
                              labelRect.x, _
                              yCord - halfLabelHeight, _
                              labelRect.cx, _
                              yCord + halfLabelHeight, LabelFont, _
                              GfxTextAlignment.Near, _
                              GfxTextAlignment.Center, _
                              GfxTextFormatFlags.NoClip, _
                              GfxTextTrimming.CHAR)
        End If

        _GFX.ResetClip()
    End Sub

    ''' <summary>
    ''' Paints a white base, then stacks the band colours from each level outward, and draws the
    ''' target and average lines over them. Everything is clipped to the band rectangle, and a
    ''' border is added at the end.
    ''' </summary>
    Private Sub DrawColorBands()

        Dim rect As GFXRECT
        Dim scaleMax As Double
        Dim scaleMin As Double
        Dim xRatio As Double
        Dim xHeight As Double
        Dim yCord As Double

        rect = Me.GetColorBandsRect()

        '
        ' Limit the painting to the draw region.
        _GFX.SetClip(rect.x, rect.y, rect.cx, rect.cy)

        ' The white base shows through only where no visible band covers the area.
        _GFX.FillRectangle(rect.x, rect.y, rect.cx, rect.cy, ColorTranslator.ToOle(Color.White))

        '
        ' Get scale min value, max value, ratio and height
        GetScaleMaxMin(Me.DataVariable, scaleMax, scaleMin)
        xRatio = GetScaleRatio(rect.y, rect.cy, scaleMax, scaleMin)
        xHeight = rect.cy

        ' Each upper band repaints the area from the top edge down to its own level, so later
        ' calls cover the top of earlier ones. Only the slice between two consecutive levels keeps
        ' the earlier colour. The target is painted in both passes, so it first fills the whole
        ' rectangle.
        If Me.DataVariable.TGT.Visible Then
            DrawUpperColorBand(scaleMin, xRatio, rect, Me.Colors.TargetColor, Me.DataVariable.TGT)
        End If

        If Me.DataVariable.UWL.Visible Then
            DrawUpperColorBand(scaleMin, xRatio, rect, Me.Colors.UpperWarningColor, Me.DataVariable.UWL)
        End If

        If Me.DataVariable.UCL.Visible Then
            DrawUpperColorBand(scaleMin, xRatio, rect, Me.Colors.UpperControlColor, Me.DataVariable.UCL)
        End If

        If Me.DataVariable.USL.Visible Then
            DrawUpperColorBand(scaleMin, xRatio, rect, Me.Colors.UpperSpecColor, Me.DataVariable.USL)
        End If

        ' The lower pass mirrors the upper one. Each band repaints the area from its own level
        ' down to the bottom edge, in the order target, warning, control, specification.
        If Me.DataVariable.TGT.Visible Then
            DrawLowerColorBand(scaleMin, xRatio, rect, Me.Colors.TargetColor, Me.DataVariable.TGT)
        End If

        If Me.DataVariable.LWL.Visible Then
            DrawLowerColorBand(scaleMin, xRatio, rect, Me.Colors.LowerWarningColor, Me.DataVariable.LWL)
        End If

        If Me.DataVariable.LCL.Visible Then
            DrawLowerColorBand(scaleMin, xRatio, rect, Me.Colors.LowerControlColor, Me.DataVariable.LCL)
        End If

        If Me.DataVariable.LSL.Visible Then
            DrawLowerColorBand(scaleMin, xRatio, rect, Me.Colors.LowerSpecColor, Me.DataVariable.LSL)
        End If
        '
        ' draw the current target line.
        If Me.DataVariable.TGT.Visible And Not Double.IsNaN(Me.DataVariable.TGT.Value) Then
            ' The target line is clamped to the rectangle in the same way as the bands, and it is
            ' drawn after all fills so that it stays visible.
            yCord = GetScalePoint(xRatio, Me.DataVariable.TGT.Value, scaleMin, xHeight)
            If yCord < rect.y Then
                yCord = rect.y
            End If
            If yCord > rect.cy Then
                yCord = rect.cy
            End If
            _GFX.DrawLine(rect.x, yCord, rect.cx, yCord, 1, ColorTranslator.ToOle(Me.Colors.TargetLineColor))
        End If

        '
        ' Draw the current average line
        If Not Double.IsNaN(Me.DataVariable.Average) And Not Me.DataVariable.Average = -9.0E+99 Then

            yCord = GetScalePoint(xRatio, Me.DataVariable.Average, scaleMin, xHeight)

            If yCord < rect.y Then
                yCord = rect.y
            End If
            If yCord > rect.cy Then
                yCord = rect.cy
            End If
            _GFX.DrawLine(rect.x, yCord, rect.cx, yCord, 1, ColorTranslator.ToOle(Me.Colors.AverageLineColor))
        End If

        ' The clip is reset before the border is drawn, so the border is not trimmed by the clip
        ' region.
        _GFX.ResetClip()
        _GFX.DrawRectangle(rect.x, rect.y, rect.cx, rect.cy, 1, Me.ChartForeColor.ToOle)
    End Sub

    ''' <summary>
    ''' Fills from the top edge of bounds down to the level's y position, clamped to the rectangle.
    ''' It is shared with DrawRangeChart, which passes the range scale and range rectangle instead.
    ''' </summary>
    Private Sub DrawUpperColorBand(ByVal sMin As Double, ByVal sRatio As Double, _
                                   ByVal bounds As GFXRECT, _
                                   ByVal bandColor As Color, _
                                   ByVal band As ChartColorBand)
        Dim yCord As Double
        yCord = GetScalePoint(sRatio, band.Value, sMin, bounds.cy)
        If yCord < bounds.y Then
            yCord = bounds.y
        End If
        If yCord > bounds.cy Then
            yCord = bounds.cy
        End If
        _GFX.FillRectangle(bounds.x, bounds.y, bounds.cx, yCord, ColorTranslator.ToOle(bandColor))

    End Sub

    ''' <summary>
    ''' Fills from the level's y position down to the bottom edge of bounds, using the same clamping
    ''' as DrawUpperColorBand.
    ''' </summary>
    Private Sub DrawLowerColorBand(ByVal sMin As Double, ByVal sRatio As Double, _
                                   ByVal bounds As GFXRECT, _
                                   ByVal bandColor As Color, _
                                   ByVal band As ChartColorBand)

        Dim yCord As Double

        '
        ' Get the specification color band.
        yCord = GetScalePoint(sRatio, band.Value, sMin, bounds.cy)
        If yCord < bounds.y Then
            yCord = bounds.y
        End If
        If yCord > bounds.cy Then
            yCord = bounds.cy
        End If
        _GFX.FillRectangle(bounds.x, yCord, bounds.cx, bounds.cy, ColorTranslator.ToOle(bandColor))

    End Sub


    ''' <summary>
    ''' Plots the variable in two passes over the same x positions. The first pass draws connecting
    ''' lines and the second draws population ticks and point markers. The markers therefore cover
    ''' the line ends. The routine also stores each point's X and Y for later use.
    ''' </summary>
    Private Sub DrawPoints()

        Dim rect As GFXRECT
        Dim triangle(0 To 3) As GFXPOINT

        rect = Me.GetColorBandsRect()
        _GFX.SetClip(rect.x, rect.y, rect.cx, rect.cy)

        Dim scaleMax As Double
        Dim scaleMin As Double
        GetScaleMaxMin(Me.DataVariable, scaleMax, scaleMin)

        _PointArray = Array.CreateInstance(GetType(ChartDataPointCoordinate), Me.DataVariable.DataPointCount)

        Dim xRatio As Double = GetScaleRatio(rect.y, rect.cy, scaleMax, scaleMin)
        Dim xHeight As Double = rect.cy

        '
        ' find the scale between points.
        Dim idx As Long
        Dim xpt As Double
        Dim ypt As Double
        ' The points are spread evenly with an 8-unit inset on both sides. For bands from x 8 to
        ' 408 with 5 points, xdx is (400 - 16) / 4 = 96, which puts the points at 16, 112, 208,
        ' 304 and 400.
        Dim xdx As Double = (rect.cx - 8 - (rect.x + 8)) / (Me.DataVariable.DataPointCount - 1)
        ' Draw the connecting lines.
        Dim lx As Double
        Dim ly As Double
        Dim drawLine As Boolean = False
        Dim lineColor As Integer = ColorTranslator.ToOle(Me.Colors.ChartLineColor)
        Dim pointColor As Integer = ColorTranslator.ToOle(Me.Colors.ChartPointColor)
        Dim highlightColor As Integer = ColorTranslator.ToOle(Me.Colors.HighlightColor)
        Dim tickMarkColor As Integer = ColorTranslator.ToOle(Me.Colors.TickMarkColor)
        Dim dp As ChartDataPoint

        Dim pv As ChartDataPoint
        Dim lyMax As Double
        Dim lyMin As Double

        xpt = rect.x + 8
        ' The first pass draws lines only. A line goes from the previous non-null point to the
        ' current one.
        For idx = 0 To Me.DataVariable.DataPointCount - 1
            dp = Me.DataVariable.GetDataPoint(CInt(idx))
            If Not dp.IsNull Then
                ' The first non-null point only sets the start of the line; nothing is drawn for
                ' it yet.
                If Not drawLine Then
                    ypt = GetScalePoint(xRatio, dp.Value, scaleMin, xHeight)
                    drawLine = True
                Else
                    ypt = GetScalePoint(xRatio, dp.Value, scaleMin, xHeight)

                    _GFX.DrawLine(lx, ly, xpt, ypt, 2, lineColor)
                End If
                lx = xpt
                ly = ypt
            End If
            ' x advances for null points too, so the spacing stays fixed and the next line bridges
            ' the gap. For example, with points 0 and 2 present and point 1 null, one line joins
            ' points 0 and 2.
            xpt = xpt + xdx
        Next
        '
        ' now re-draw as circles.
        xpt = rect.x + 8
        For idx = 0 To Me.DataVariable.DataPointCount - 1
            dp = Me.DataVariable.GetDataPoint(CInt(idx))
            ' X is stored even for null points, because DrawAxisTickMarks positions ticks for
            ' every index.
            dp.X = xpt
            If Not dp.IsNull Then
                ' When population variables exist, each point also gets a small horizontal tick
                ' for every non-null population value at the same index.
                If Me.DataVariable.PopVariableCount > 0 Then

                    lyMax = Double.NaN
                    lyMin = Double.NaN

                    '
                    ' This chart will draw a little tick from the lowest to highest value of the population
                    ' points.
                    For popIdx As Integer = 0 To Me.DataVariable.PopVariableCount - 1
                        pv = Me.DataVariable.GetPopVariable(popIdx).GetDataPoint(idx)
                        If Not pv.IsNull Then
                            ypt = GetScalePoint(xRatio, pv.Value, scaleMin, xHeight)
                            ' NaN stands for no value yet, so the first population value seeds
                            ' both the highest and the lowest y.
                            If Double.IsNaN(lyMax) Then
                                lyMax = ypt
                            Else
                                If ypt > lyMax Then
                                    lyMax = ypt
                                End If
                            End If
                            If Double.IsNaN(lyMin) Then
                                lyMin = ypt
                            Else
                                If ypt < lyMin Then
                                    lyMin = ypt
                                End If
                            End If
                            _GFX.DrawLine(xpt - 2, ypt, xpt + 2, ypt, 1, tickMarkColor)
                        End If
                    Next

                    ' A vertical line joins the extreme ticks whenever at least one population
                    ' value existed. With a single value, the line has zero length.
                    If Not (Double.IsNaN(lyMax) Or Double.IsNaN(lyMin)) Then
                        _GFX.DrawLine(xpt, lyMax, xpt, lyMin, 1, tickMarkColor)
                    End If
                End If
                '
                ' Draw the point
                ypt = GetScalePoint(xRatio, dp.Value, scaleMin, xHeight)
                dp.Y = ypt
                '
                ' When highlight, draw a triangle, otherwise draw a point.
                If dp.Highlight Then
                    '
                    ' When highlighted, draw an isoc. triangle with no left or right vertex.
                    triangle(0).x = xpt
                    ' For a point at (100, 50), the vertices are (100, 46), (104, 54), (96, 54)
                    ' and again (100, 46). The repeated fourth vertex closes the outline.
                    triangle(0).y = ypt - 4
                    triangle(1).x = xpt + 4
                    triangle(1).y = ypt + 4
                    triangle(2).x = xpt - 4
                    triangle(2).y = ypt + 4
                    triangle(3).x = xpt
                    triangle(3).y = ypt - 4
                    _GFX.FillPolygon(triangle, highlightColor)
                    _GFX.DrawPolygon(triangle, 1, pointColor)

                Else
                    ' Normal points are 4-unit circles, given by the edges of their bounding box,
                    ' filled and then outlined in the point colour.
                    _GFX.FillEllipse(xpt - 2, ypt - 2, xpt + 2, ypt + 2, pointColor)
                    _GFX.DrawEllipse(xpt - 2, ypt - 2, xpt + 2, ypt + 2, 1, pointColor)

                End If
            End If
            xpt = xpt + xdx
        Next

        _GFX.ResetClip()

    End Sub

    ''' <summary>
    ''' Draws a range bar chart below the control chart. It first computes each point's range,
    ''' either from the population spread or from the difference to the next value. It then scales
    ''' the chart from 0 up to just above the larger of the largest range and RangeUCL, and draws
    ''' range bands, lines, bars and labels.
    ''' </summary>
    Private Sub DrawRangeChart()
        Dim charRect As GFXRECT = Me.GetRangeChartRect()
        Dim rect As GFXRECTF
        Dim labelRect As GFXRECT
        Dim rangeMin As Double = 0.0
        Dim rangeMax As Double = Me.DataVariable.RangeUCL.Value
        Dim rangeRatio As Double
        Dim rangeValue As Double

        Dim maxRangeValue As Double
        Dim point1 As ChartDataPoint
        Dim point2 As ChartDataPoint

        Dim labelHgt As Integer
        Dim idx1 As Integer
        Dim idx2 As Integer

        '
        ' First find the maximum range from the average of the rubrick processing
        maxRangeValue = Me.DataVariable.GetMaxRangeDataValue()

        ' The largest range starts from the variable's stored value and is widened by every range
        ' computed below.
        With Me.DataVariable
            ' With population variables, each point's range is the spread of its non-null
            ' population values. For example, 5.2, 4.8 and 5.5 give 0.7. A point with no
            ' population values gets no stored range.
            If Me.DataVariable.PopVariableCount > 0 Then
                For idx1 = 0 To Me.DataVariable.DataPointCount - 1
                    rangeMin = Double.NaN
                    rangeMax = Double.NaN
                    For idx2 = 0 To Me.DataVariable.PopVariableCount - 1
                        point1 = Me.DataVariable.GetPopVariable(idx2).GetDataPoint(idx1)
                        If Not point1.IsNull Then
                            If Double.IsNaN(rangeMin) Then
                                rangeMin = point1.Value
                            Else
                                rangeMin = Math.Min(rangeMin, point1.Value)
                            End If
                            If Double.IsNaN(rangeMax) Then
                                rangeMax = point1.Value
                            Else
                                rangeMax = Math.Max(rangeMax, point1.Value)
                            End If
                        End If
                    Next
                    point1 = Me.DataVariable.GetDataPoint(idx1)
                    point1.RangeValue = Double.NaN
                    If Not (Double.IsNaN(rangeMin) Or Double.IsNaN(rangeMax)) Then
                        point1.RangeValue = Math.Abs(rangeMax - rangeMin)
                        Me.DataVariable.SetDataPoint(idx1, point1)
                        If Double.IsNaN(maxRangeValue) Then
                            maxRangeValue = point1.RangeValue
                        Else
                            maxRangeValue = Math.Max(maxRangeValue, point1.RangeValue)
                        End If
                    End If
                Next
            Else
                ' Without population variables, the moving range is used. Each non-null point is
                ' compared with the next non-null point after it, and the inner loop stops at the
                ' first one found. For example, values 10, null, 13 and 11 give ranges 3 and 2,
                ' and a maximum of 3.
                rangeMin = Double.NaN
                rangeMax = Double.NaN
                For idx1 = 0 To Me.DataVariable.DataPointCount - 1
                    point1 = Me.DataVariable.GetDataPoint(idx1)
                    If Not point1.IsNull Then
                        For idx2 = idx1 + 1 To Me.DataVariable.DataPointCount - 1
                            point2 = Me.DataVariable.GetDataPoint(idx2)
                            If Not point2.IsNull Then
                                point2.RangeValue = Math.Abs(point1.Value - point2.Value)
                                If Double.IsNaN(maxRangeValue) Then
                                    maxRangeValue = point2.RangeValue
                                    Exit For
                                Else
                                    maxRangeValue = Math.Max(maxRangeValue, point2.RangeValue)
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                Next
            End If

            rangeMin = 0.0
            ' The top of the scale leaves headroom. With RangeUCL 4, a largest range of 6 gives a
            ' top of 6.3, while a largest range of 3 gives 4.4. A NaN largest range fails the
            ' comparison and takes the RangeUCL branch.
            If maxRangeValue > .RangeUCL.Value Then
                rangeMax = maxRangeValue + (maxRangeValue * 0.05)
            Else
                rangeMax = .RangeUCL.Value + (.RangeUCL.Value * 0.1)
            End If
        End With

        ' The bottom of the scale is fixed at 0, so every bar grows from zero.
        rangeRatio = GetScaleRatio(charRect.y, charRect.cy, rangeMax, rangeMin)

        '
        ' Limit the painting to the draw region.
        _GFX.SetClip(charRect.x, charRect.y, charRect.cx, charRect.cy)

        '
        ' Start grading the chart.
        With Me.DataVariable

            '
            ' Draw the color bands.
            If .RangeTGT.Visible Then
                ' The bands use the same paint order as the main chart, but the range chart has no
                ' specification bands.
                DrawUpperColorBand(rangeMin, rangeRatio, charRect, Me.Colors.TargetColor, .RangeTGT)
            End If

            If .RangeUWL.Visible Then
                DrawUpperColorBand(rangeMin, rangeRatio, charRect, Me.Colors.UpperWarningColor, .RangeUWL)
            End If

            If .RangeUCL.Visible Then
                DrawUpperColorBand(rangeMin, rangeRatio, charRect, Me.Colors.UpperControlColor, .RangeUCL)
            End If

            If .RangeTGT.Visible Then
                DrawLowerColorBand(rangeMin, rangeRatio, charRect, Me.Colors.TargetColor, .RangeTGT)
            End If

            If .RangeLWL.Visible Then
                DrawLowerColorBand(rangeMin, rangeRatio, charRect, Me.Colors.LowerWarningColor, .RangeLWL)
            End If

            If .RangeLCL.Visible Then
                DrawLowerColorBand(rangeMin, rangeRatio, charRect, Me.Colors.LowerControlColor, .RangeLCL)
            End If
            '
            ' Draw the Target line on the Range data

            If .RangeTGT.Visible And Not Double.IsNaN(.RangeTGT.Value) Then
                rangeValue = GetScalePoint(rangeRatio, .RangeTGT.Value, rangeMin, charRect.cy)
                _GFX.DrawLine(charRect.x, rangeValue, charRect.cx, rangeValue, 1, ColorTranslator.ToOle(Me.Colors.TargetLineColor))
            End If

            '
            ' Draw the Average line on the Range data.
            If .RangeAVG.Visible And Not Double.IsNaN(.RangeAVG.Value) Then
                rangeValue = GetScalePoint(rangeRatio, .RangeAVG.Value, rangeMin, charRect.cy)
                _GFX.DrawLine(charRect.x, rangeValue, charRect.cx, rangeValue, 1, ColorTranslator.ToOle(Me.Colors.AverageLineColor))
            End If
        End With
        '
        ' Estimate the Range Bouding rectangle from the control chart region
        ' with a minimum of 8 units on the left and right 
        '
        Dim rectpoint As Integer
        Dim rectdx As Double
        ' The bar width assumes at least 50 slots, so with fewer points the bars are narrower than
        ' the point spacing above and fill only the left part of the area.
        rectpoint = Me.DataVariable.DataPointCount
        If rectpoint < 50 Then
            rectpoint = 50
        End If

        ' With population ranges, each bar is centred on its slot and the bars start at index 0.
        ' With moving ranges, the bars start at index 1, because the first point has no earlier
        ' value to compare with.
        If Me.DataVariable.PopVariableCount > 0 Then
            ' For a range area from x 8 to 408 and 50 slots, rectdx is (400 - 16) / 49, about 7.84
            ' units per bar.
            rectdx = (charRect.cx - 8 - (charRect.x + 8)) / (rectpoint - 1)
            rect.x = charRect.x + 8 - (rectdx / 2)
            idx1 = 0
        Else
            rectdx = (charRect.cx - 8 - (charRect.x + 8)) / (rectpoint - 1)
            rect.x = charRect.x + 8
            idx1 = 1
        End If

        For idx1 = idx1 To Me.DataVariable.DataPointCount - 1
            point1 = Me.DataVariable.GetDataPoint(idx1)
            rect.cx = rect.x + rectdx

            If Not Double.IsNaN(point1.RangeValue) Then
                ' Each bar reaches from its scaled range value down to the bottom of the range
                ' area.
                rect.y = GetScalePoint(rangeRatio, point1.RangeValue, rangeMin, charRect.cy)
                rect.cy = charRect.cy
                _GFX.FillRectangle(rect.x, rect.y, rect.cx, rect.cy, ColorTranslator.ToOle(Me.Colors.ChartLineColor))
                _GFX.DrawRectangle(rect.x, rect.y, rect.cx, rect.cy, 1, ColorTranslator.ToOle(Me.Colors.ChartPointColor))
            End If
            ' The next bar starts at this bar's right edge, even when this point had no range, so
            ' the bars keep their slot positions.
            rect.x = rect.cx

        Next

        _GFX.ResetClip()
        _GFX.DrawRectangle(charRect.x, charRect.y, charRect.cx, charRect.cy, 1, 0)

        '
        ' Draw the band labels.
        labelRect = Me.GetColorBandLabelRect()
        ' The range labels use the same horizontal strip as the main band labels, limited
        ' vertically to the range area.
        rect.x = labelRect.x
        rect.y = charRect.y
        rect.cx = labelRect.cx
        rect.cy = charRect.cy

        _GFX.SetClip(rect.x, rect.y, rect.cx, rect.cy)

        '
        ' Get the 1/2 character height
        labelHgt = _GFX.MeasureText("M", LabelFont).cy / 2

        ' Only UCL, TGT and LCL get labels here, and each is clamped so that an off-scale label
        ' stays at the edge of the area.
        With Me.DataVariable
            '
            ' Draw the band labels
            If .RangeUCL.Visible Then
                rangeValue = GetScalePoint(rangeRatio, .RangeUCL.Value, rangeMin, charRect.cy)
                If rangeValue < rect.y Then
                    rangeValue = rect.y
                End If
                If rangeValue > rect.cy Then
                    rangeValue = rect.cy
                End If
                _GFX.DrawText(.RangeUCL.Label, rect.x, rangeValue - labelHgt, rect.cx, rangeValue + labelHgt, LabelFont, GfxTextAlignment.Near, GfxTextAlignment.Center, GfxTextFormatFlags.NoClip, GfxTextTrimming.CHAR)
            End If

            If .RangeTGT.Visible Then
                rangeValue = GetScalePoint(rangeRatio, .RangeTGT.Value, rangeMin, charRect.cy)
                If rangeValue < rect.y Then
                    rangeValue = rect.y
                End If
                If rangeValue > rect.cy Then
                    rangeValue = rect.cy
                End If
                _GFX.DrawText(.RangeTGT.Label, rect.x, rangeValue - labelHgt, rect.cx, rangeValue + labelHgt, LabelFont, GfxTextAlignment.Near, GfxTextAlignment.Center, GfxTextFormatFlags.NoClip, GfxTextTrimming.CHAR)
            End If

            If .RangeLCL.Visible Then
                rangeValue = GetScalePoint(rangeRatio, .RangeLCL.Value, rangeMin, charRect.cy)
                If rangeValue < rect.y Then
                    rangeValue = rect.y
                End If
                If rangeValue > rect.cy Then
                    rangeValue = rect.cy
                End If
                _GFX.DrawText(.RangeLCL.Label, rect.x, rangeValue - labelHgt, rect.cx, rangeValue + labelHgt, LabelFont, GfxTextAlignment.Near, GfxTextAlignment.Center, GfxTextFormatFlags.NoClip, GfxTextTrimming.CHAR)
            End If
        End With
        _GFX.ResetClip()
    End Sub

    ''' <summary>
    ''' Loads the icon resource on every call and disposes it through Using after drawing it into
    ''' the 24-unit square from GetInfoRect.
    ''' </summary>
    Private Sub DrawInfoIcon()
        Dim rect As GFXRECT
        rect = Me.GetInfoRect()
        Using img As System.Drawing.Image = My.Resources.InfoIcon32
            _GFX.DrawImage(img, rect)
        End Using
    End Sub

    ''' <summary>
    ''' Starts from the inner rectangle, applies Padding, moves the top below the header when one is
    ''' shown, and narrows the right edge for band labels. The bottom is replaced in steps: by the
    ''' rule box, then by the axis, then shortened to three quarters when a range chart is shown.
    ''' </summary>
    Public Function GetColorBandsRect() As GFXRECT

        Dim rect As GFXRECT = Me.GetInnerChartRect()

        '
        ' Calculate the left and top border of the color band rect
        rect.x = rect.x + Me.Padding
        rect.y = rect.y + Me.Padding

        '
        ' Add the header band (if it exists) to the top band rectangle.
        If Me.ShowHeader Then
            rect.y = rect.y + _GFX.MeasureText("M", Me.HeaderFont).cy + Me.Padding
        End If
        '
        ' Calculate the right and bottom of the band rect
        rect.cx = rect.cx - Me.Padding

        '
        ' Take the band labels into account when measuring the right boundary of the color band rectangle.
        If Me.ShowBandLabels Then
            ' Subtracting the width of "MMM" here makes the band right edge coincide with the x
            ' position computed in GetColorBandLabelRect.
            rect.cx = rect.cx - _GFX.MeasureText("MMM", Me.LabelFont).cx
        End If

        rect.cy = rect.cy - Me.Padding

        '
        ' Subtract the rule virolation box from the bottom of the chart.
        If Me.ShowRuleViolationBox Then
            ' The bottom is replaced, not reduced, by the rule box top.
            rect.cy = Me.GetRuleRect().y
        End If

        '
        ' Subtract the axis from the bottom of the chart.
        If Me.ShowTickMarks Or Me.ShowAxisBox Then
            ' The bottom is replaced again by the axis top. GetAxisRect already lies above the
            ' rule box, so this overrides the previous step whenever an axis is shown.
            rect.cy = Me.GetAxisRect().y
        End If
        '
        ' If a range chart is being displayed, reduce the y height of the control chart 
        ' toward the top of the available space.
        If Me.ShowRangeChart Then
            ' This places the bottom edge 0.75 of the height below the top.
            ' For a top of 40 and a bottom of 400 the new bottom is 310. The range chart uses the
            ' space below.
            rect.cy = rect.y + ((rect.cy - rect.y) * 0.75)
        End If

        Return rect
    End Function


    ''' <summary>
    ''' The range chart fills the gap between the shortened band bottom plus Padding and the axis
    ''' top, over the same horizontal extent as the bands.
    ''' </summary>
    Public Function GetRangeChartRect() As GFXRECT
        Dim rect As GFXRECT
        Dim bands As GFXRECT
        Dim axis As GFXRECT
        bands = Me.GetColorBandsRect()
        axis = Me.GetAxisRect()
        rect.x = bands.x
        rect.y = bands.cy + Me.Padding
        rect.cx = bands.cx
        rect.cy = axis.y
        Return rect
    End Function

    ''' <summary>
    ''' A strip at the right of the inner rectangle, running its full height, whose left edge equals
    ''' the band rectangle's right edge when labels are shown.
    ''' </summary>
    Public Function GetColorBandLabelRect() As GFXRECT
        Dim rect As GFXRECT
        Dim iRect As GFXRECT
        iRect = Me.GetInnerChartRect()
        '
        ' Don't forget to extend the border below the color band rectangle in case there are
        ' label that will extend passed the end of the drawing rectangle.
        '
        rect.x = iRect.cx - _GFX.MeasureText("MMM", LabelFont).cx - Me.Padding
        rect.y = iRect.y
        rect.cx = iRect.cx
        rect.cy = iRect.cy
        Return rect
    End Function

    ''' <summary>
    ''' Here cx and cy are the right and bottom edge coordinates, not sizes. With Width 400 and
    ''' Height 300, the rectangle spans 0 to 399 and 0 to 299. Every other rectangle in the class
    ''' follows this convention.
    ''' </summary>
    Public Function GetOuterChartRect() As GFXRECT
        Dim rect As GFXRECT
        rect.x = 0
        rect.y = 0
        rect.cx = Me.Width - 1
        rect.cy = Me.Height - 1
        Return rect
    End Function

    ''' <summary>
    ''' Insets each edge by Padding. With the 400 by 300 chart and Padding 4, this gives x 4 to 395
    ''' and y 4 to 295.
    ''' </summary>
    Public Function GetInnerChartRect() As GFXRECT
        Dim rect As GFXRECT = GetOuterChartRect()
        rect.x += Me.Padding
        rect.y += Me.Padding
        rect.cx -= Me.Padding
        rect.cy -= Me.Padding
        Return rect
    End Function

    ''' <summary>
    ''' The header is inset by Padding from the inner rectangle. With Padding 4 and an M height of
    ''' 13, it spans y 8 to 25, which is the same amount GetColorBandsRect moves the bands down for
    ''' it.
    ''' </summary>
    Public Function GetHeaderRect() As GFXRECT
        Dim rect As GFXRECT
        Dim iRect As GFXRECT
        iRect = Me.GetInnerChartRect()
        rect.x = iRect.x + Me.Padding
        rect.y = iRect.y + Me.Padding
        rect.cx = iRect.cx - Me.Padding
        rect.cy = rect.y + _GFX.MeasureText("M", HeaderFont).cy + Me.Padding
        Return rect
    End Function

    ''' <summary>
    ''' The bottom of the axis area sits Padding above the rule box when the box is shown, otherwise
    ''' at the inner bottom. Its top depends on the mode: the widest rotated label for tick marks,
    ''' or one M-height for the axis box.
    ''' </summary>
    Public Function GetAxisRect() As GFXRECT
        Dim rect As GFXRECT
        Dim iRect As GFXRECT
        Dim cdp As ChartDataPoint
        Dim textWidth As Integer
        Dim maxWidth As Integer

        iRect = Me.GetInnerChartRect()

        rect.x = iRect.x
        rect.cy = iRect.cy
        rect.cx = iRect.cx


        '
        ' Subtract the rule virolation box from the bottom of the chart.
        If Me.ShowRuleViolationBox Then
            rect.cy = Me.GetRuleRect().y - Me.Padding

        End If

        If Me.ShowTickMarks Then
            If Me.DataVariable.DataPointCount > 0 Then

                For idx As Integer = 0 To Me.DataVariable.DataPointCount - 1
                    cdp = Me.DataVariable.GetDataPoint(idx)
                    textWidth = _GFX.MeasureText(cdp.AxisValue, Me.AxisFont).cx
                    If textWidth > maxWidth Then
                        maxWidth = textWidth
                    End If
                Next
            End If
            ' For example, with label widths of 30 and 42, a bottom at 260 and Padding 4, the top
            ' is 260 - 42 - 4 = 214.
            rect.y = rect.cy - maxWidth - Me.Padding
        ElseIf Me.ShowAxisBox Then
            rect.y = rect.cy - _GFX.MeasureText("M", Me.AxisFont).cy - Me.Padding
        End If
        Return rect
    End Function

    ''' <summary>
    ''' The bottom-left box is as wide and as tall as "MMM" in the rule font, with its bottom on the
    ''' inner bottom edge. For an inner bottom of 295 and a text height of 13, it spans y 282 to
    ''' 295.
    ''' </summary>
    Public Function GetRuleRect() As GFXRECT

        Dim rect As GFXRECT
        Dim iRect As GFXRECT

        iRect = GetInnerChartRect()
        rect.x = iRect.x
        rect.y = iRect.cy - _GFX.MeasureText("MMM", Me.RuleFont).cy
        rect.cx = rect.x + _GFX.MeasureText("MMM", Me.RuleFont).cx
        rect.cy = iRect.cy
        Return rect
    End Function

    ''' <summary>
    ''' Placed between the rule box and the value box with Padding on both sides, sharing the rule
    ''' box's top and bottom.
    ''' </summary>
    Public Function GetFooterRect() As GFXRECT
        Dim rect As GFXRECT
        Dim ruleBox As GFXRECT
        Dim valueBox As GFXRECT
        ruleBox = Me.GetRuleRect()
        valueBox = Me.GetValueRect()
        rect.x = ruleBox.cx + Me.Padding
        rect.y = ruleBox.y
        rect.cx = valueBox.x - Me.Padding
        rect.cy = ruleBox.cy
        Return rect
    End Function

    ''' <summary>
    ''' Right-aligned with the axis right edge and placed Padding below the axis bottom. The box is
    ''' exactly as wide and tall as the formatted last value, or as "NULL" when that value is empty.
    ''' </summary>
    Public Function GetValueRect() As GFXRECT
        Dim rect As GFXRECT
        Dim offRect As GFXRECT
        Dim valRect As GFXRECT
        Dim Text As String

        offRect = Me.GetAxisRect()
        Text = Me.DataVariable.GetLastValueFormatted()
        If String.IsNullOrEmpty(Text) Then
            Text = "NULL"
        End If

        valRect = _GFX.MeasureText(Text, ValueFont)

        rect.y = offRect.cy + Me.Padding
        rect.cy = rect.y + valRect.cy
        rect.x = offRect.cx - valRect.cx
        rect.cx = offRect.cx
        Return rect
    End Function

    ''' <summary>
    ''' A 24 by 24 square in the top-right corner of the inner rectangle.
    ''' </summary>
    Public Function GetInfoRect() As GFXRECT
        Dim rect As GFXRECT
        Dim inRect As GFXRECT
        '
        ' Get the inner rectangle of the chart
        inRect = GetInnerChartRect()
        rect.x = inRect.cx - 24
        rect.y = inRect.y
        rect.cx = rect.x + 24
        rect.cy = rect.y + 24
        Return rect
    End Function

    ''' <summary>
    ''' These methods save whatever the wrapper holds from the last Draw, so they must be called
    ''' after Draw.
    ''' </summary>
    Public Sub SaveBmp(ByVal stream As System.IO.Stream)
        _GFX.SaveBMP(stream)
    End Sub

    Public Sub SavePng(ByVal stream As System.IO.Stream)
        _GFX.SavePNG(stream, 95)
    End Sub

    Public Sub SaveJpg(ByVal stream As System.IO.Stream)
        _GFX.SaveJPG(stream, 95)
    End Sub

    ''' <summary>
    ''' Returns the array allocated by the most recent DrawPoints, or Nothing before the first Draw.
    ''' </summary>
    Public ReadOnly Property PointArray As ChartDataPointCoordinate()
        Get
            Return Me._PointArray
        End Get
    End Property

    'IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Disposes the wrapper last passed to Draw, so the caller must not use that wrapper after
        ' disposing the chart. Repeated calls do nothing because of the flag.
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
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
#End Region

    ''' <summary>
    ''' Set after the first Dispose call, so later calls skip the cleanup.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls


End Class
