Imports System.ComponentModel
Imports System.Drawing.Design

''' <summary>
''' Provide custom graphic for the Target value
''' portion of the Target/Limits (VariantLimit) settings, by
''' picking the canonical property editor to do most of the work.
''' </summary>
Public Class TargetLimitEditor
    Inherits LimitEditor

    ''' <summary>
    ''' True makes the grid reserve a swatch box and call PaintValue.
    ''' </summary>
    Public Overrides Function GetPaintValueSupported(ByVal context As ITypeDescriptorContext) As Boolean

        'Notify user control that we handle the drawing
        Return True

    End Function


    Public Overrides Sub PaintValue(e As PaintValueEventArgs)

        ' Red 0, green 192, blue 0.
        Dim baseColor As Color = Color.FromArgb(&H0, &HC0, &H0)

        Dim tBrush As SolidBrush = New SolidBrush(baseColor)

        ' The base paints first. The fill then covers all of e.Bounds, so only the green swatch is
        ' visible.
        MyBase.PaintValue(e)

        e.Graphics.FillRectangle(tBrush, e.Bounds)

        tBrush.Dispose()

    End Sub

End Class
