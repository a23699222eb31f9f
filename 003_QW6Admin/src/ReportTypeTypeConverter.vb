Imports Lorvilor.QualityWindow.Models
Imports System.ComponentModel
''' <summary>
''' Converts text typed or picked in the property grid into Constants.ReportType values. The
''' drop-down list is offered but not enforced, so free text also reaches ConvertFrom.
''' </summary>
Public Class ReportTypeTypeConverter

    Inherits TypeConverter

    Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean

        If (sourceType Is GetType(String)) Then

            Return True

        End If

        Return MyBase.CanConvertFrom(context, sourceType)

    End Function

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object

        ' The Case labels below read the display list by position, so standardValues(i) must stay
        ' in step with arr(i) in GetStandardValues. Reordering or inserting an entry there shifts
        ' every mapping here.
        Dim standardValues As TypeConverter.StandardValuesCollection = Me.GetStandardValues(context)

        If (TypeOf value Is [String]) Then

            ' Both sides are upper-cased, so matching ignores case. Either the short code or the
            ' full display label is accepted, e.g. "a10" or "attribute count = 10" both give
            ' AttributeCount10.
            Select Case CType(value, [String]).ToUpper()

                Case "V", standardValues(0).ToString.ToUpper

                    Return Constants.ReportType.Variables

                Case "VT", standardValues(1).ToString.ToUpper

                    Return Constants.ReportType.VariableTargetRange

                Case "A", standardValues(2).ToString.ToUpper

                    Return Constants.ReportType.AttributeMeasureable

                Case "A1", standardValues(3).ToString.ToUpper

                    Return Constants.ReportType.AttributeCount1

                Case "A3", standardValues(4).ToString.ToUpper

                    Return Constants.ReportType.AttributeCount3

                Case "A5", standardValues(5).ToString.ToUpper

                    Return Constants.ReportType.AttributeCount5

                Case "A10", standardValues(6).ToString.ToUpper

                    Return Constants.ReportType.AttributeCount10

                Case "A20", standardValues(7).ToString.ToUpper

                    Return Constants.ReportType.AttributeCount20

                Case "A30", standardValues(8).ToString.ToUpper

                    Return Constants.ReportType.AttributeCount30

                ' A string may also give a ReportType member name, ignoring case. Any other
                ' string, including an empty one, raises a conversion error.
                Case Else

                    For Each name As String In [Enum].GetNames(GetType(Constants.ReportType))
                        If String.Equals(name, CType(value, [String]), StringComparison.OrdinalIgnoreCase) Then
                            Return [Enum].Parse(GetType(Constants.ReportType), name)
                        End If
                    Next

                    Throw GetConvertFromException(value)

            End Select

        End If

        ' Non-string input, including Nothing, goes to the base converter, which raises an
        ' exception for types it cannot convert.
        Return MyBase.ConvertFrom(context, culture, value)

    End Function

    '=======================================================
    '=======================================================
    ' This implementation of "TypeConverter" overrides three separate methods, this is  
    ' required to support a combo-box in the Property Grid.
    ':[GetStandardValuesSupported]: 
    ' This is used to give the property grid the ability to make this type of list. 
    '=======================================================

    Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean

        ' Return true since we do in-fact support standard values
        Return True

    End Function

    ':[GetStandardValuesExclusive]: 
    ' This tells the Property browser that other values are allowed as well. 
    '=======================================================

    Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean

        ' Return false so the property grid also allows other values
        Return False

    End Function

    ':[GetStandardValues]: 
    ' This function populates a list of values and assigns them to 
    '   the property in the grid. 
    ' NOTE: this is plugged into the property by adding the following 
    ' attributes to the property: 
    '  
    ' <Category("Property Types"), TypeConverter(GetType(MyReportType))> _ 
    ' Public Property MyDynamicReportTypeProperty() As MyReportType 
    '=======================================================

    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection

        ' An upper bound of 8 gives nine entries, indices 0 to 8. Their order is the contract
        ' ConvertFrom relies on.
        Dim arr(8) As String

        arr(0) = "Variable"

        arr(1) = "Variable Target Range"

        arr(2) = "Attribute Measurable"

        arr(3) = "Attribute Count = 1"

        arr(4) = "Attribute Count = 3"

        arr(5) = "Attribute Count = 5"

        arr(6) = "Attribute Count = 10"

        arr(7) = "Attribute Count = 20"

        arr(8) = "Attribute Count = 30"

        ' Return the standard collection list type 
        Return New TypeConverter.StandardValuesCollection(arr)

    End Function

End Class
