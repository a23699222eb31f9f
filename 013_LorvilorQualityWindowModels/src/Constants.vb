' Declares a text range with upper and lower bounds, and the line styles, where On_ is -1 and Off
' is 0.
Imports System.Xml.Serialization

#Region "Global Types Definitions"
Public Structure RangeItemType
    Public Text As String
    Public MaxVal As Double
    Public MinVal As Double
End Structure

Public Enum LineType
    On_ = -1
    Off = 0
    Crosshatch = 1
    Grid = 2
    Err = 3
    PhantomLine = 4
End Enum
#End Region
