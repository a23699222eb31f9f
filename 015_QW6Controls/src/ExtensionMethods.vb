Option Strict On
Option Explicit On
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Drawing

Public Module ExtensionMethods
	''' <summary>
	''' Converts a GDI color value to an OLE color value.
	''' NOTE: PowerPoint colors use the BGR color space, while Visual Basic GDI primitives use RGB.  As a consequence, we must convert the
	'''   color values to prevent graphics from displaying in the wrong colors
	''' </summary><remarks></remarks>
	<Extension()> _
	Public Function ToOle(ByVal color As Color) As Integer
		' Known system colors are reduced to their ARGB components so that they convert to BGR values.
		Return System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(color.ToArgb()))
	End Function

	<Extension()> _
	Public Function ToPointArray(ByVal points() As GFXPOINT) As Point()
		Dim list = New List(Of Point)()
		' An empty array gives an empty result. A Nothing array throws on enumeration.
		For Each pt In points
			list.Add(New Point(pt.x, pt.y))
		Next
		Return list.ToArray()
	End Function

	''' <summary>
	''' Converts a GFXRECT structure to a RectangleF structure
	''' </summary><remarks></remarks>
	<Extension()> _
	Public Function ToRectangleF(ByVal rect As GFXRECT) As RectangleF
		' GFXRECT cx/cy hold the right and bottom edges, not sizes, so width is cx - x. For
		' example, x=10, cx=50 gives width 40. If cx is less than x, the width is negative.
		Return New RectangleF(CType(rect.x, Single), CType(rect.y, Single), CType(rect.cx - rect.x, Single), CType(rect.cy - rect.y, Single))
	End Function
	<Extension()> _
	Public Function ToRectangle(ByVal rect As GFXRECT) As Rectangle
		Return New Rectangle(rect.x, rect.y, rect.cx - rect.x, rect.cy - rect.y)
	End Function

	<Extension()> _
	Public Function GetFontStyle(ByVal font As GFXFONT) As FontStyle
		' Regular is zero, so each set flag is OR-ed onto an empty style.
		Dim style As FontStyle = FontStyle.Regular
		If font.fontBold Then
			style = style Or FontStyle.Bold
		End If
		If font.fontItalic Then
			style = style Or FontStyle.Italic
		End If
		If font.fontUnderline Then
			style = style Or FontStyle.Underline
		End If
		If font.fontStrikeout Then
			style = style Or FontStyle.Strikeout
		End If
		Return style
	End Function

	<Extension()>
	Public Function ToGFXFONT(ByVal value As Drawing.Font) As GFXFONT
		' The caller must supply the color separately; it is always left as 0 here.
		Dim result As GFXFONT
		result.fontBold = value.Bold
		result.fontColor = 0 'DEVNOTE: font color is returned separately
		result.fontItalic = value.Italic
		result.fontName = value.Name
		result.fontSize = value.Size
		result.fontStrikeout = value.Strikeout
		result.fontUnderline = value.Underline
		Return result
	End Function

	''' <summary>
	''' Creates a StringFormat object using values from the given alignment, format flag and trimming values.
	''' NOTE: Uses a copy of StringFormat.GenericDefault so that we don't have to worry about
	'''   disposing the returned object
	''' </summary><remarks></remarks>
	<Extension()> _
	Public Function CreateStringFormat(ByVal hAlign As GfxTextAlignment, ByVal vAlign As GfxTextAlignment, ByVal tFormat As GfxTextFormatFlags, _
	ByVal tTrimming As GfxTextTrimming) As StringFormat
		Dim stringFormatting As StringFormat = New StringFormat(StringFormat.GenericDefault)
		' These casts keep the numeric value unchecked, so each Gfx enum member must share its
		' value with the matching System.Drawing member.
		stringFormatting.Alignment = CType(hAlign, StringAlignment)
		stringFormatting.LineAlignment = CType(vAlign, StringAlignment)
		stringFormatting.FormatFlags = CType(tFormat, StringFormatFlags)
		stringFormatting.Trimming = CType(tTrimming, StringTrimming)
		Return stringFormatting
	End Function

	''' <summary>
	''' Returns the scale ratio given the y-values of the top and bottom of the existing axis and the maximum and minimum scale values.
	''' </summary><remarks></remarks>
	<Extension()> _
	Public Function GetScaleRatio(ByVal yTop As Double, ByVal yBottom As Double, ByVal sMax As Double, ByVal sMin As Double) As Double
		' For example, yTop=400, yBottom=100, sMax=50 and sMin=0 give 300/50 = 6 drawing units per
		' scale unit. The sign of yTop - yBottom carries into the ratio.
		Dim hAxis As Double = yTop - yBottom
		Dim vAxis As Double = sMax - sMin
		GetScaleRatio = 0
		' A zero or inverted scale range returns 0 instead of dividing. Every point then maps to
		' the lower offset.
		If vAxis > 0 Then GetScaleRatio = hAxis / vAxis
	End Function

	''' <summary>
	''' Returns a value that would be located (multiplication of value by scale ratio) based on a
	''' provided ratio and value along the scale range.
	''' </summary><remarks></remarks>
	<Extension()> _
	Public Function GetScalePoint(ByVal dblRatio As Double, ByVal dblPoint As Double, ByVal dblMin As Double, ByVal sngLowerOffset As Single) As Double
		' For example, ratio 6, point 20, min 0 and offset 100 give 220.
		GetScalePoint = (dblRatio * (dblPoint - dblMin)) + sngLowerOffset
	End Function

	<Extension()> _
	Public Sub GetScaleMaxMin(ByVal variable As ChartVariable, ByRef outMax As Double, ByRef outMin As Double)
		'NOTE: The logic to display additional vertical space for the defined control lines is as follows:
		' Max = (Max displayed value to plot) + (lngDivisor x sngMaxPercent) 
		' Min = (Min displayed value to plot) - (lngDivisor x sngMinPercent) 
		'First, the max displayed value is defaulted to the value of the greatest data point.  This is
		'then replaced by the maximum scale control line value, if that value is greater than the max
		'data point value.  Then, the max data value (or control line value) is increased by an amount
		'calculated as lngDivisor x sngMaxPercent
		'Where lngDivisor = (Max displayed value to plot) - (Min displayed value to plot)
		'and sngMaxPercent and sngMinPercent are .05, for 5%.  This Value (lngDivisor) is defaulted to
		'the difference of the greatest data point and the smallest data point, but may be replaced by
		'larger differences if the maximum scale value and/or the minimum scale value is provided
		'and these scale values bound a range that is larger than the range defined by the greatest and
		'smallest data points.  The goal here is to allow additional vertical space which is relative to
		'the vertical extent of some displayed data
		Dim dblMax As Double = variable.GetMaxDataValue
		' With no non-null points these start at the MinValue/MaxValue sentinels and stay there
		' unless a visible limit replaces them.
		Dim dblMin As Double = variable.GetMinDataValue
		Dim sngMaxPercent As Double = 0.05
		Dim sngMinPercent As Double = 0.05
		' Only visible limits widen the range. TGT is tested against both ends because a target
		' can lie above or below all the data.
		Dim lngDivisor As Double
		'Adjust the Max and MIN to accomodate all control limits - project 738 - 2/3/2005
		'Adjust the Max/Min for the USL if it is drawn - project 738 - 2/4/2005
		If variable.USL.Visible AndAlso variable.USL.Value > dblMax Then dblMax = variable.USL.Value
		'Adjust the Max/Min for the UCL if it is drawn - project 738 - 2/3/2005
		If variable.UCL.Visible AndAlso variable.UCL.Value > dblMax Then dblMax = variable.UCL.Value
		'Adjust the Max/Min for the UWL if it is drawn - project 738 - 2/4/2005
		If variable.UWL.Visible AndAlso variable.UWL.Value > dblMax Then dblMax = variable.UWL.Value
		'Adjust the Max/Min for the TGT if it is drawn - project 738 - 2/4/2005
		If variable.TGT.Visible AndAlso variable.TGT.Value > dblMax Then dblMax = variable.TGT.Value
		'Adjust the Max/Min for the LSL if it is drawn - project 738 - 2/4/2005
		If variable.LSL.Visible AndAlso variable.LSL.Value < dblMin Then dblMin = variable.LSL.Value
		'Adjust the Max/Min for the LCL if it is drawn - project 738 - 2/4/2005
		If variable.LCL.Visible AndAlso variable.LCL.Value < dblMin Then dblMin = variable.LCL.Value
		'Adjust the Max/Min for the LWL if it is drawn - project 738 - 2/4/2005
		If variable.LWL.Visible AndAlso variable.LWL.Value < dblMin Then dblMin = variable.LWL.Value
		'Adjust the Max/Min for the TGT if it is drawn - project 738 - 2/4/2005
		If variable.TGT.Visible AndAlso variable.TGT.Value < dblMin Then dblMin = variable.TGT.Value
		'Allow conn.points to override specifications
		If variable.MaximumValue <> Nothing Or variable.MinimumValue <> Nothing Then
			' Skipped only when both MaximumValue and MinimumValue are zero (Nothing compares as 0
			' for Double), the default when no bounds are set; one zero bound, such as a minimum of
			' 0, still applies. These bounds then clip the range inward, overriding data and limits
			' beyond them.
			If dblMax > variable.MaximumValue Then dblMax = variable.MaximumValue
			If dblMin < variable.MinimumValue Then dblMin = variable.MinimumValue
		End If
		' For example, max 20 and min 10 give a divisor of 10. That adds 0.5 on each side, giving
		' 20.5 and 9.5.
		lngDivisor = (dblMax) - (dblMin)
		outMax = dblMax + (lngDivisor * sngMaxPercent)
		outMin = dblMin - (lngDivisor * sngMinPercent)
	End Sub
End Module
