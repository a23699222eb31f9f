Imports System.ComponentModel
Imports System.Globalization
Imports QW.Logging
Imports PELTENOR.Shared.ParseExtensions

''' <summary>
''' Converts double <see cref="FieldMember.Min"/> and <see cref="FieldMember.Max"/> objects to and from other
''' representations such as serialized to string.
''' </summary>
Public Class MinMaxTypeConverter
    Inherits TypeConverter


    Private ReadOnly _Logger As QWLogger = New QWLogger(GetType(MinMaxTypeConverter))

    ''' <summary>
    ''' <para>
    ''' Determines whether converter can convert from string <paramref name="sourceType"/>.
    ''' </para>
    ''' </summary>
    Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean

        ' Only strings are accepted; the base converter is never asked about other types.
        Return sourceType Is GetType(String)

    End Function

    ''' <summary>
    ''' <para>
    ''' Converts from given string <paramref name="value"/> to a Double.
    ''' </para>
    ''' <para>
    ''' If parsing fails, this returns 0.
    ''' </para>
    ''' </summary>
    Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object

        'example: "5,123.4500"

        Dim doubleVal As Double

        If TypeOf value Is String Then

            ' When parsing fails, doubleVal keeps its default of 0, and that 0 is returned.
            If Not TryParseDouble(CStr(value), culture, doubleVal) Then

                _Logger.LogWarning("[{name}] Unable to parse value '{0}' to Double. Returning 0.",
                                    "ConvertFrom",
                                    value)

            End If

            Return doubleVal

        Else

            Return MyBase.ConvertFrom(context, culture, value)

        End If

    End Function

    ''' <summary>
    ''' Converts given <paramref name="value">value</paramref> to <paramref name="destinationType"/>,
    ''' based on <paramref name="culture"/> and <paramref name="context"/>.
    ''' </summary>
    Public Overrides Function ConvertTo(context As ITypeDescriptorContext,
                                        culture As CultureInfo,
                                        value As Object,
                                        destinationType As Type) As Object

        Dim doubleVal As Double

        If destinationType Is GetType(String) Then

            ' Nothing shows as empty text, not as "0".
            If value Is Nothing Then
                Return ""
            End If

            ' With no culture given, the current culture supplies the decimal and group
            ' separators.
            If culture Is Nothing Then
                culture = CultureInfo.CurrentCulture
            End If

            Dim decimals As Integer = 0
            If Not TryConvertToDouble(value, culture, doubleVal) Then

                ' On failure doubleVal stays 0, so "0" is shown with the field's decimals.
                _Logger.LogWarning("[{name}] Unable to convert value '{value}' to Double. Returning 0.", "ConvertTo", value)

            End If

            ' Decimals come only from a FieldViewModel being edited; any other instance gets 0
            ' decimals, so values display rounded to whole numbers.
            If context IsNot Nothing AndAlso TypeOf context.Instance Is FieldViewModel Then
                Dim propertiesViewModel = CType(context.Instance, FieldViewModel)
                decimals = propertiesViewModel.Decimals
            End If

            ' With decimals = 4 the format is "{0:F4}", so 5123.45 shows as "5123.4500" in en-US.
            ' F adds no group separators.
            Dim format As String = "{0:F" + decimals.ToString() + "}"
            Return String.Format(culture, format, doubleVal)

        Else

            Return MyBase.ConvertTo(context, culture, value, destinationType)

        End If

    End Function

End Class
