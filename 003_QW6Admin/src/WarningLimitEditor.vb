Imports System.ComponentModel
Imports System.Drawing.Design

''' <summary>
''' Provide custom graphic for the Warning value
''' portion of the Warning/Limits setting in the Zone Limits (VariantLimit), by
''' picking the canonical property editor to do most of the work.
''' </summary>
Public Class WarningLimitEditor
    Inherits LimitEditor

    ''' <summary>
    ''' True makes the grid reserve a swatch box and call PaintValue.
    ''' </summary>
    Public Overrides Function GetPaintValueSupported(ByVal context As ITypeDescriptorContext) As Boolean

        'Notify user control that we handle the drawing
        Return True

    End Function


    Public Overrides Sub PaintValue(e As PaintValueEventArgs)

        Dim baseColor As Color = Color.Yellow

        Dim tBrush As SolidBrush = New SolidBrush(baseColor)

        ' The base paints first. The yellow fill then covers all of e.Bounds, so only the yellow
        ' swatch is visible.
        MyBase.PaintValue(e)

        e.Graphics.FillRectangle(tBrush, e.Bounds)

        tBrush.Dispose()

    End Sub

End Class
