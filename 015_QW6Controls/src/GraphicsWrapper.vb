' Wraps a GDI+ Graphics for COM callers, which pass integer coordinates, OLE colors and font
' records instead of .NET types. Drawing targets either an existing device context (Initialize) or
' a private 32-bit ARGB bitmap (InitalizeBitmap), and every drawing method works on whichever
' Graphics was created last. Shapes are either drawn straight away or built up in a lazily created
' GraphicsPath that persists until StartPath or ClearPath, so a caller can add figures and then
' fill and outline the same path. Smoothing and text modes are stored in fields and reapplied each
' time a Graphics is created, so they can be set at any point. Export methods encode a bitmap
' handle to a file, and the Save methods encode the private bitmap to a stream.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Runtime.InteropServices

''' <summary>
''' ClassInterfaceType.None means COM clients see no generated class interface and reach the object
''' only through IGraphicsWrapper (or IDisposable).
''' </summary>
<Guid("46EF2AAF-AC33-4241-91E0-2D9B8EA8278A"),
ClassInterface(ClassInterfaceType.None)>
Public Class GraphicsWrapper
    Implements IGraphicsWrapper
    Implements IDisposable

    ''' <summary>
    ''' Set only by InitalizeBitmap; it is the surface behind the Save methods and stays Nothing
    ''' when drawing to a device context.
    ''' </summary>
    Private mBMP As System.Drawing.Image
    Private mGFX As System.Drawing.Graphics
    ''' <summary>
    ''' Read through the GFXPath property, which creates the path on first use.
    ''' </summary>
    Private mGFXPath As System.Drawing.Drawing2D.GraphicsPath
    ''' <summary>
    ''' Checked by the drawing methods, which silently do nothing once it is True; Initialize and
    ''' InitalizeBitmap clear it, so the instance can be reused after Dispose.
    ''' </summary>
    Private mDisposed As Boolean = False
    Private mSmoothingMode As GfxSmoothingMode = GfxSmoothingMode.AntiAlias
    Private mTextRenderingMode As GfxTextRenderingMode = GfxTextRenderingMode.AntiAlias

    ''' <summary>
    ''' The handle arrives as a 32-bit Integer and is widened to IntPtr. The stored smoothing and
    ''' text modes are reapplied because a new Graphics starts with default settings.
    ''' </summary>
    Public Sub Initialize(hDC As Integer) Implements IGraphicsWrapper.Initialize
        Me.GFX = System.Drawing.Graphics.FromHdc(New IntPtr(hDC))
        ' The cast maps by number, so each GfxSmoothingMode value becomes the SmoothingMode with
        ' the same numeric value; the text rendering cast below works the same way.
        Me.GFX.SmoothingMode = CType(Me.SmoothingMode, System.Drawing.Drawing2D.SmoothingMode)
        Me.GFX.TextRenderingHint = CType(Me.TextRenderingMode, TextRenderingHint)
        Me.mDisposed = False
    End Sub

    Public Sub InitalizeBitmap(width As Integer, height As Integer) Implements IGraphicsWrapper.InitalizeBitmap
        ' The caller draws into this bitmap afterwards and can encode it with SavePNG, SaveJPG or
        ' SaveBMP.
        Me.mBMP = New Bitmap(width, height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Me.GFX = System.Drawing.Graphics.FromImage(Me.mBMP)
        Me.GFX.SmoothingMode = CType(Me.SmoothingMode, System.Drawing.Drawing2D.SmoothingMode)
        Me.GFX.TextRenderingHint = CType(Me.TextRenderingMode, TextRenderingHint)
        Me.mDisposed = False
    End Sub

    Public Sub Dispose() Implements IGraphicsWrapper.Dispose
        If Not Me.mDisposed Then
            ' The backing field is tested rather than the GFXPath property, because the property
            ' getter would create a path only for it to be disposed.
            If Me.GFX IsNot Nothing Then
                Me.GFX.Dispose()
                Me.GFX = Nothing
            End If
            If Me.mGFXPath IsNot Nothing Then
                Me.GFXPath.Dispose()
                Me.GFXPath = Nothing
            End If
            If Me.mBMP IsNot Nothing Then
                Me.mBMP.Dispose()
                Me.mBMP = Nothing
            End If
        End If
        ' Set even when already disposed, so repeated calls are harmless.
        Me.mDisposed = True
    End Sub

    Public Sub DrawBitmap(hBitmap As IntPtr, x As Integer, y As Integer, cx As Integer, cy As Integer) Implements IGraphicsWrapper.DrawBitmap
        Dim bounds As New GFXRECT()
        bounds.x = x
        bounds.y = y
        bounds.cx = cx
        bounds.cy = cy

        ' The Using disposes only the Image made from the handle; the handle passed in stays with
        ' the caller.
        Using image As System.Drawing.Image = Drawing.Image.FromHbitmap(hBitmap)
            Me.DrawImage(image, bounds)
        End Using
    End Sub

    Public Sub DrawImage(image As System.Drawing.Image, bounds As GFXRECT) Implements IGraphicsWrapper.DrawImage
        Me.GFX.DrawImage(image, bounds.ToRectangle)
    End Sub

    ''' <summary>
    ''' Like most shape methods here, cx and cy are the right and bottom edges, not a size: x=10,
    ''' y=20, cx=50, cy=60 gives a 40×40 box at (10,20).
    ''' </summary>
    Public Sub DrawEllipse(x As Integer, y As Integer, cx As Integer, cy As Integer, width As Integer, color As Integer) Implements IGraphicsWrapper.DrawEllipse
        If Not Me.mDisposed Then
            ' The color is an OLE color with red in the low byte, so &HFF gives pure red and
            ' &HFF0000 gives pure blue.
            Using pen As New Pen(ColorTranslator.FromOle(color), width)
                Me.GFX.DrawEllipse(pen, Rectangle.FromLTRB(x, y, cx, cy))
            End Using
        End If
    End Sub

    Public Sub DrawLine(x As Integer, y As Integer, cx As Integer, cy As Integer, width As Integer, color As Integer) Implements IGraphicsWrapper.DrawLine
        If Not Me.mDisposed Then
            Using pen As New Pen(ColorTranslator.FromOle(color), width)
                Me.GFX.DrawLine(pen, x, y, cx, cy)
            End Using
        End If
    End Sub

    Public Sub DrawPolygon(ByRef points() As GFXPOINT, width As Integer, color As Integer) Implements IGraphicsWrapper.DrawPolygon
        If Not Me.mDisposed Then
            Using pen As New Pen(ColorTranslator.FromOle(color), width)
                Me.GFX.DrawPolygon(pen, points.ToPointArray)
            End Using
        End If
    End Sub

    Public Sub DrawRectangle(x As Integer, y As Integer, cx As Integer, cy As Integer, width As Integer, color As Integer) Implements IGraphicsWrapper.DrawRectangle
        If Not Me.mDisposed Then
            Using pen As New Pen(ColorTranslator.FromOle(color), width)
                Me.GFX.DrawRectangle(pen, Rectangle.FromLTRB(x, y, cx, cy))
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The text box is given as left, top, right and bottom, as for the shapes; font size is in
    ''' points and the brush uses the font record's color.
    ''' </summary>
    Public Sub DrawText(<MarshalAs(UnmanagedType.BStr)> value As String, x As Integer, y As Integer, cx As Integer, cy As Integer, ByRef font As GFXFONT, hAlign As GfxTextAlignment, vAlign As GfxTextAlignment, format As GfxTextFormatFlags, trimming As GfxTextTrimming) _
    Implements IGraphicsWrapper.DrawText
        If Not Me.mDisposed Then
            Using b As New SolidBrush(ColorTranslator.FromOle(font.fontColor))
                Using f As New Font(font.fontName, font.fontSize, font.GetFontStyle, GraphicsUnit.Point)
                    Me.GFX.DrawString(value, f, b, RectangleF.FromLTRB(x, y, cx, cy), CreateStringFormat(hAlign, vAlign, format, trimming))
                End Using
            End Using
        End If
    End Sub

    Public Sub DrawText2(<MarshalAs(UnmanagedType.BStr)> value As String, ByRef bounds As GFXRECT, ByRef font As GFXFONT, hAlign As GfxTextAlignment, vAlign As GfxTextAlignment, format As GfxTextFormatFlags, trimming As GfxTextTrimming) Implements IGraphicsWrapper.DrawText2
        If Not Me.mDisposed Then
            Using b As New SolidBrush(ColorTranslator.FromOle(font.fontColor))
                Using f As New Font(font.fontName, font.fontSize, font.GetFontStyle, GraphicsUnit.Point)
                    Me.GFX.DrawString(value, f, b, bounds.ToRectangleF, CreateStringFormat(hAlign, vAlign, format, trimming))
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' No layout box is given, so the text is not wrapped or clipped, and alignment is applied
    ''' around the point (x, y).
    ''' </summary>
    Public Sub DrawText3(<MarshalAs(UnmanagedType.BStr)> value As String, x As Integer, y As Integer, ByRef font As GFXFONT, hAlign As GfxTextAlignment, vAlign As GfxTextAlignment, format As GfxTextFormatFlags, trimming As GfxTextTrimming) Implements IGraphicsWrapper.DrawText3
        If Not Me.mDisposed Then
            Using b As New SolidBrush(ColorTranslator.FromOle(font.fontColor))
                Using f As New Font(font.fontName, font.fontSize, font.GetFontStyle, GraphicsUnit.Point)
                    Me.GFX.DrawString(value, f, b, x, y, CreateStringFormat(hAlign, vAlign, format, trimming))
                End Using
            End Using
        End If
    End Sub

    Public Sub FillEllipse(x As Integer, y As Integer, cx As Integer, cy As Integer, color As Integer) Implements IGraphicsWrapper.FillEllipse
        If Not Me.mDisposed Then
            Using b As New SolidBrush(ColorTranslator.FromOle(color))
                Me.GFX.FillEllipse(b, Rectangle.FromLTRB(x, y, cx, cy))
            End Using
        End If
    End Sub

    Public Sub FillPolygon(ByRef points() As GFXPOINT, color As Integer) Implements IGraphicsWrapper.FillPolygon
        If Not Me.mDisposed Then
            Using b As New SolidBrush(ColorTranslator.FromOle(color))
                Me.GFX.FillPolygon(b, points.ToPointArray)
            End Using
        End If
    End Sub

    Public Sub FillRectangle(x As Integer, y As Integer, cx As Integer, cy As Integer, color As Integer) Implements IGraphicsWrapper.FillRectangle
        If Not Me.mDisposed Then
            Using b As New SolidBrush(ColorTranslator.FromOle(color))
                Me.GFX.FillRectangle(b, Rectangle.FromLTRB(x, y, cx, cy))
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Needs a Graphics from Initialize or InitalizeBitmap. Only the size of the result matters: x
    ''' and y are always 0.
    ''' </summary>
    Public Function MeasureText(value As String, font As GFXFONT) As GFXRECT Implements IGraphicsWrapper.MeasureText
        Using gfxFont As System.Drawing.Font = New Font(font.fontName, font.fontSize, font.GetFontStyle, GraphicsUnit.Point)
            Dim measureString = Me.GFX.MeasureString(value, gfxFont)
            Return New GFXRECT() With {
                .x = 0,
                .y = 0,
                .cx = CInt(measureString.Width + 4),
                .cy = CInt(measureString.Height + 4)
            }
        End Using
    End Function

    Private Property GFX As System.Drawing.Graphics
        Get
            Return Me.mGFX
        End Get
        Set(value As System.Drawing.Graphics)
            Me.mGFX = value
        End Set
    End Property

    ''' <summary>
    ''' The getter creates an empty path when none exists, so PathAdd calls after ClearPath start a
    ''' fresh path without an explicit create step.
    ''' </summary>
    Private Property GFXPath As System.Drawing.Drawing2D.GraphicsPath
        Get
            If Me.mGFXPath Is Nothing Then
                Me.mGFXPath = New System.Drawing.Drawing2D.GraphicsPath()
            End If
            Return Me.mGFXPath
        End Get
        Set(value As System.Drawing.Drawing2D.GraphicsPath)
            ' Only assigning Nothing disposes the previous path; assigning another path replaces
            ' the field without disposing the old one.
            If value Is Nothing And Me.mGFXPath IsNot Nothing Then
                Me.mGFXPath.Dispose()
            End If
            Me.mGFXPath = value
        End Set
    End Property

    Public Property SmoothingMode As GfxSmoothingMode Implements IGraphicsWrapper.SmoothingMode
        Get
            Return Me.mSmoothingMode
        End Get
        Set(value As GfxSmoothingMode)
            Me.mSmoothingMode = value
            If Not Me.mDisposed AndAlso Me.GFX IsNot Nothing Then
                Me.GFX.SmoothingMode = CType(Me.mSmoothingMode, System.Drawing.Drawing2D.SmoothingMode)
            End If
        End Set
    End Property

    Public Property TextRenderingMode As GfxTextRenderingMode Implements IGraphicsWrapper.TextRenderingMode
        Get
            Return Me.mTextRenderingMode
        End Get
        Set(value As GfxTextRenderingMode)
            Me.mTextRenderingMode = value
            If Not Me.mDisposed AndAlso Me.GFX IsNot Nothing Then
                Me.GFX.TextRenderingHint = CType(Me.mTextRenderingMode, TextRenderingHint)
            End If
        End Set
    End Property

    Public Sub ResetClip() Implements IGraphicsWrapper.ResetClip
        If Not Me.mDisposed Then
            Me.GFX.ResetClip()
        End If
    End Sub

    ''' <summary>
    ''' CombineMode.Replace discards any earlier clip instead of intersecting with it, so nested
    ''' clips must be recomputed by the caller.
    ''' </summary>
    Public Sub SetClip(x As Integer, y As Integer, cx As Integer, cy As Integer) Implements IGraphicsWrapper.SetClip
        If Not Me.mDisposed Then
            Me.GFX.SetClip(Drawing.Rectangle.FromLTRB(x, y, cx, cy), CombineMode.Replace)
        End If
    End Sub

    ''' <summary>
    ''' Disposes the current path through the property setter; the next PathAdd or draw call starts
    ''' from an empty path.
    ''' </summary>
    Public Sub ClearPath() Implements IGraphicsWrapper.ClearPath
        Me.GFXPath = Nothing
    End Sub

    ''' <summary>
    ''' Draws the accumulated path without clearing it, so FillPath and DrawPath can be called in
    ''' sequence on the same figures.
    ''' </summary>
    Public Sub DrawPath(width As Integer, color As Integer) Implements IGraphicsWrapper.DrawPath
        If Not Me.mDisposed Then
            Using pen As New Pen(ColorTranslator.FromOle(color), width)
                Me.GFX.DrawPath(pen, Me.GFXPath)
            End Using
        End If
    End Sub

    Public Sub FillPath(color As Integer) Implements IGraphicsWrapper.FillPath
        If Not Me.mDisposed Then
            Using brsh As New SolidBrush(ColorTranslator.FromOle(color))
                Me.GFX.FillPath(brsh, Me.GFXPath)
            End Using
        End If
    End Sub

    Public Sub PathAddEllipse(x As Integer, y As Integer, cx As Integer, cy As Integer) Implements IGraphicsWrapper.PathAddEllipse
        Me.GFXPath.AddEllipse(Rectangle.FromLTRB(x, y, cx, cy))
    End Sub

    Public Sub PathAddLine(x As Integer, y As Integer, cx As Integer, cy As Integer) Implements IGraphicsWrapper.PathAddLine
        Me.GFXPath.AddLine(x, y, cx, cy)
    End Sub

    Public Sub PathAddPolygon(ByRef points() As GFXPOINT) Implements IGraphicsWrapper.PathAddPolygon
        Me.GFXPath.AddPolygon(points.ToPointArray)
    End Sub

    Public Sub PathAddRectangle(x As Integer, y As Integer, cx As Integer, cy As Integer) Implements IGraphicsWrapper.PathAddRectangle
        Me.GFXPath.AddRectangle(Rectangle.FromLTRB(x, y, cx, cy))
    End Sub

    ''' <summary>
    ''' Clears any earlier path, so figures from a previous shape never carry over into the next
    ''' one.
    ''' </summary>
    Public Sub StartPath() Implements IGraphicsWrapper.StartPath
        Me.ClearPath()
    End Sub

    Public Sub PathAddCurve(ByRef points() As GFXPOINT) Implements IGraphicsWrapper.PathAddCurve
        Me.GFXPath.AddCurve(points.ToPointArray)
    End Sub

    Public Sub DrawCurve(ByRef points() As GFXPOINT, width As Integer, color As Integer) Implements IGraphicsWrapper.DrawCurve
        If Not Me.mDisposed Then
            Using pen As New Pen(ColorTranslator.FromOle(color), width)
                Me.GFX.DrawCurve(pen, points.ToPointArray)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Passes index as the starting point offset and nCount as the number of curve segments, at
    ''' tension 0.8. For example, index 2 and nCount 3 draws the curve through points 2 to 5.
    ''' </summary>
    Public Sub PathAddCurve2(ByRef points() As GFXPOINT, index As Integer, nCount As Integer) Implements IGraphicsWrapper.PathAddCurve2
        Me.GFXPath.AddCurve(points.ToPointArray, index, nCount, tension:=0.8F)
    End Sub

    Public Sub PathAddPolygon2(ByRef points() As GFXPOINT, index As Integer, nCount As Integer) Implements IGraphicsWrapper.PathAddPolygon2
        ' Here nCount counts points, not segments: index 2 and nCount 3 takes points 2, 3 and 4. A
        ' range running past the end of the array just yields fewer points.
        Dim array = points.Skip(index).Take(nCount).ToArray.ToPointArray
        Me.GFXPath.AddPolygon(array)
    End Sub

    ''' <summary>
    ''' .NET callers that use Using or cast to IDisposable reach the same cleanup as COM callers of
    ''' Dispose.
    ''' </summary>
    Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
        If Not Me.mDisposed Then
            Me.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Works on the bitmap handle passed in, not on the wrapper's own bitmap, so it can run before
    ''' any Initialize call.
    ''' </summary>
    Public Sub ExportBMP(hBitmap As Integer, filename As String)
        Using img = Drawing.Image.FromHbitmap(New IntPtr(hBitmap))
            img.Save(filename, System.Drawing.Imaging.ImageFormat.Bmp)
        End Using
    End Sub

    Public Sub ExportPNG(hBitmap As Integer, filename As String, Optional quality As Integer = 95)
        Dim encoder = System.Drawing.Imaging.Encoder.Quality
        ' The quality goes to the encoder as a 64-bit value, which is why it is widened with CLng.
        Dim encoderParameter = New System.Drawing.Imaging.EncoderParameter(encoder, CLng(quality))
        Dim encoderParameters = New System.Drawing.Imaging.EncoderParameters(1)
        encoderParameters.Param(0) = encoderParameter
        Dim codecInfo = Me.GetEncoder(System.Drawing.Imaging.ImageFormat.Png)
        Using img = Drawing.Image.FromHbitmap(New IntPtr(hBitmap))
            img.Save(filename, codecInfo, encoderParameters)
        End Using
    End Sub


    Public Sub ExportJPG(hBitmap As Integer, filename As String, Optional quality As Integer = 95)
        Dim encoder = System.Drawing.Imaging.Encoder.Quality
        Dim encoderParameter = New System.Drawing.Imaging.EncoderParameter(encoder, CLng(quality))
        Dim encoderParameters = New System.Drawing.Imaging.EncoderParameters(1)
        encoderParameters.Param(0) = encoderParameter
        Dim codecInfo = Me.GetEncoder(System.Drawing.Imaging.ImageFormat.Jpeg)
        Using img = Drawing.Image.FromHbitmap(New IntPtr(hBitmap))
            img.Save(filename, codecInfo, encoderParameters)
        End Using
    End Sub

    ''' <summary>
    ''' Matches codecs on the format's GUID and returns Nothing when no installed encoder matches.
    ''' </summary>
    Private Function GetEncoder(format As System.Drawing.Imaging.ImageFormat) As System.Drawing.Imaging.ImageCodecInfo
        Dim codecs As System.Drawing.Imaging.ImageCodecInfo() = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
        For Each codec As System.Drawing.Imaging.ImageCodecInfo In codecs
            If codec.FormatID = format.Guid Then Return codec
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes only when InitalizeBitmap has created a bitmap; after Dispose or in device-context
    ''' mode nothing is written.
    ''' </summary>
    Public Sub SaveBMP(stream As IO.Stream)
        If Me.mBMP IsNot Nothing Then
            Me.mBMP.Save(stream, System.Drawing.Imaging.ImageFormat.Bmp)
        End If
    End Sub

    Public Sub SavePNG(stream As IO.Stream, Optional quality As Integer = 95)
        If Me.mBMP IsNot Nothing Then
            Dim encoder = System.Drawing.Imaging.Encoder.Quality
            Dim encoderParameter = New System.Drawing.Imaging.EncoderParameter(encoder, CLng(quality))
            Dim encoderParameters = New System.Drawing.Imaging.EncoderParameters(1)
            encoderParameters.Param(0) = encoderParameter
            Dim codecInfo = Me.GetEncoder(System.Drawing.Imaging.ImageFormat.Png)
            Me.mBMP.Save(stream, codecInfo, encoderParameters)
        End If
    End Sub

    Public Sub SaveJPG(stream As IO.Stream, Optional quality As Integer = 95)
        If Me.mBMP IsNot Nothing Then
            Dim encoder = System.Drawing.Imaging.Encoder.Quality
            Dim encoderParameter = New System.Drawing.Imaging.EncoderParameter(encoder, CLng(quality))
            Dim encoderParameters = New System.Drawing.Imaging.EncoderParameters(1)
            encoderParameters.Param(0) = encoderParameter
            Dim codecInfo = Me.GetEncoder(System.Drawing.Imaging.ImageFormat.Jpeg)
            Me.mBMP.Save(stream, codecInfo, encoderParameters)
        End If
    End Sub

    Public Sub TranslateTransform(dx As Single, dy As Single) Implements IGraphicsWrapper.TranslateTransform
        ' MatrixOrder.Append applies the shift after any existing transform, in device space:
        ' after RotateTransform(90), TranslateTransform(10, 0) still moves output 10 pixels right
        ' on screen.
        Me.GFX.TranslateTransform(dx, dy, MatrixOrder.Append)
    End Sub

    Public Sub RotateTransform(angle As Single) Implements IGraphicsWrapper.RotateTransform
        ' Uses the default Prepend order, so the rotation happens before transforms already set,
        ' around the current origin.
        Me.GFX.RotateTransform(angle)
    End Sub

    ''' <summary>
    ''' Clears both rotation and translation and returns to identity; the clip region is left
    ''' unchanged.
    ''' </summary>
    Public Sub ResetTransform() Implements IGraphicsWrapper.ResetTransform
        Me.GFX.ResetTransform()
    End Sub
End Class
