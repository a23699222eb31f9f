' The structures, enums and interfaces of the drawing type library that the COM host shares with
' these classes. Enum values are those of the System.Drawing / WinForms types they are cast to.

Public Structure GFXPOINT
    Public x As Integer
    Public y As Integer
End Structure

''' <summary>cx and cy are the right and bottom edges, not a size.</summary>
Public Structure GFXRECT
    Public x As Integer
    Public y As Integer
    Public cx As Integer
    Public cy As Integer
End Structure

Public Structure GFXRECTF
    Public x As Single
    Public y As Single
    Public cx As Single
    Public cy As Single
End Structure

Public Structure GFXFONT
    Public fontName As String
    Public fontSize As Single
    Public fontBold As Boolean
    Public fontItalic As Boolean
    Public fontUnderline As Boolean
    Public fontStrikeout As Boolean
    Public fontColor As Integer
End Structure

Public Structure ChartDataPointCoordinate
    Public x As Integer
    Public y As Integer
End Structure

Public Enum GfxSmoothingMode
    [Default] = 0
    HighSpeed = 1
    HighQuality = 2
    None = 3
    AntiAlias = 4
End Enum

Public Enum GfxTextRenderingMode
    SystemDefault = 0
    SingleBitPerPixelGridFit = 1
    SingleBitPerPixel = 2
    AntiAliasGridFit = 3
    AntiAlias = 4
    ClearTypeGridFit = 5
End Enum

Public Enum GfxTextAlignment
    Near = 0
    Center = 1
    Far = 2
End Enum

<Flags>
Public Enum GfxTextFormatFlags
    DirectionVertical = &H2
    NoWrap = &H1000
    NoClip = &H4000
End Enum

Public Enum GfxTextTrimming
    NONE = 0
    [CHAR] = 1
    ELLIPSIS_CHAR = 3
End Enum

Public Enum ProgressBarWrapperStyle
    Blocks = 0
    Continuous = 1
    Marquee = 2
End Enum

<Flags>
Public Enum ControlAnchorStyles
    None = 0
    Top = 1
    Bottom = 2
    Left = 4
    Right = 8
End Enum

Public Interface IGraphicsWrapper
    Sub Initialize(hDC As Integer)
    Sub InitalizeBitmap(width As Integer, height As Integer)
    Sub Dispose()
    Sub DrawBitmap(hBitmap As IntPtr, x As Integer, y As Integer, cx As Integer, cy As Integer)
    Sub DrawImage(image As System.Drawing.Image, bounds As GFXRECT)
    Sub DrawEllipse(x As Integer, y As Integer, cx As Integer, cy As Integer, width As Integer, color As Integer)
    Sub DrawLine(x As Integer, y As Integer, cx As Integer, cy As Integer, width As Integer, color As Integer)
    Sub DrawPolygon(ByRef points() As GFXPOINT, width As Integer, color As Integer)
    Sub DrawRectangle(x As Integer, y As Integer, cx As Integer, cy As Integer, width As Integer, color As Integer)
    Sub DrawText(value As String, x As Integer, y As Integer, cx As Integer, cy As Integer, ByRef font As GFXFONT, hAlign As GfxTextAlignment, vAlign As GfxTextAlignment, format As GfxTextFormatFlags, trimming As GfxTextTrimming)
    Sub DrawText2(value As String, ByRef bounds As GFXRECT, ByRef font As GFXFONT, hAlign As GfxTextAlignment, vAlign As GfxTextAlignment, format As GfxTextFormatFlags, trimming As GfxTextTrimming)
    Sub DrawText3(value As String, x As Integer, y As Integer, ByRef font As GFXFONT, hAlign As GfxTextAlignment, vAlign As GfxTextAlignment, format As GfxTextFormatFlags, trimming As GfxTextTrimming)
    Sub FillEllipse(x As Integer, y As Integer, cx As Integer, cy As Integer, color As Integer)
    Sub FillPolygon(ByRef points() As GFXPOINT, color As Integer)
    Sub FillRectangle(x As Integer, y As Integer, cx As Integer, cy As Integer, color As Integer)
    Function MeasureText(value As String, font As GFXFONT) As GFXRECT
    Property SmoothingMode As GfxSmoothingMode
    Property TextRenderingMode As GfxTextRenderingMode
    Sub ResetClip()
    Sub SetClip(x As Integer, y As Integer, cx As Integer, cy As Integer)
    Sub ClearPath()
    Sub DrawPath(width As Integer, color As Integer)
    Sub FillPath(color As Integer)
    Sub PathAddEllipse(x As Integer, y As Integer, cx As Integer, cy As Integer)
    Sub PathAddLine(x As Integer, y As Integer, cx As Integer, cy As Integer)
    Sub PathAddPolygon(ByRef points() As GFXPOINT)
    Sub PathAddRectangle(x As Integer, y As Integer, cx As Integer, cy As Integer)
    Sub StartPath()
    Sub PathAddCurve(ByRef points() As GFXPOINT)
    Sub DrawCurve(ByRef points() As GFXPOINT, width As Integer, color As Integer)
    Sub PathAddCurve2(ByRef points() As GFXPOINT, index As Integer, nCount As Integer)
    Sub PathAddPolygon2(ByRef points() As GFXPOINT, index As Integer, nCount As Integer)
    Sub TranslateTransform(dx As Single, dy As Single)
    Sub RotateTransform(angle As Single)
    Sub ResetTransform()
End Interface

Public Interface IProgressBarWrapper
    Property Maximum As Integer
    Property Mininum As Integer
    Property Style As ProgressBarWrapperStyle
    Property Value As Integer
    Property Anchor As ControlAnchorStyles
    Property Enabled As Boolean
End Interface

Public Interface IProgressBarWrapperEvents
End Interface
