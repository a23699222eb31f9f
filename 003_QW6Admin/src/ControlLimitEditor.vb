' Extends LimitEditor so the property grid paints a swatch beside the value. The base painting
' runs first, then a dark red (192, 0, 0) rectangle fills the whole swatch bounds.
Imports System
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.ComponentModel
Imports System.Drawing.Design
Public Class ControlLimitEditor
    Inherits LimitEditor

    Public Overrides Function GetPaintValueSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Sub PaintValue(ByVal e As System.Drawing.Design.PaintValueEventArgs)
        Dim color As System.Drawing.Color = Drawing.Color.FromArgb(&HC0, 0, 0)
        Dim objBrush As New SolidBrush(color)

        MyBase.PaintValue(e)

        e.Graphics.FillRectangle(objBrush, e.Bounds)
        objBrush.Dispose()

    End Sub
End Class
