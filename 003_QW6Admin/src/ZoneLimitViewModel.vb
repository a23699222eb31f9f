Imports System.ComponentModel
Imports System.Globalization

''' <summary>
''' One zone limit of a variable (USL, UCL, UWL, TGT, LWL, LCL, LSL) in its stored form: "" for
''' blank, "C" for calculated, "F" and a number for a fixed value (e.g. "F12.5").
''' </summary>
<TypeConverter(GetType(ZoneLimitTypeConverter))>
Public Class ZoneLimitViewModel
    Implements ICloneable

    Public Property Type As ZoneLimitType

    Public Property Value As Double

    Public Shared ReadOnly Property [Default] As ZoneLimitViewModel
        Get
            Return New ZoneLimitViewModel()
        End Get
    End Property

    ''' <summary>
    ''' A number without the "F" is also a fixed value; text that is none of these gives Nothing.
    ''' </summary>
    Public Shared Function Parse(text As String) As ZoneLimitViewModel
        Dim number As Double
        If String.IsNullOrEmpty(text) Then Return New ZoneLimitViewModel()
        If text.Equals("C", StringComparison.OrdinalIgnoreCase) Then Return New ZoneLimitViewModel With {.Type = ZoneLimitType.Calculated}
        If text.StartsWith("F", StringComparison.OrdinalIgnoreCase) Then text = text.Substring(1)
        If Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then Return New ZoneLimitViewModel With {.Type = ZoneLimitType.Fixed, .Value = number}
        Return Nothing
    End Function

    Public Function Clone() As Object Implements ICloneable.Clone
        Return MemberwiseClone()
    End Function

    Public Overrides Function ToString() As String
        Select Case Type
            Case ZoneLimitType.Calculated
                Return "C"
            Case ZoneLimitType.Fixed
                Return "F" & Value.ToString(CultureInfo.InvariantCulture)
            Case Else
                Return ""
        End Select
    End Function

End Class
