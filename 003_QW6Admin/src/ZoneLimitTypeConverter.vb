Imports System.ComponentModel
Imports System.Globalization
Imports System.ComponentModel.Design.Serialization
Imports System.CodeDom

''' <summary>
''' Converts <see cref="QW6Admin.ZoneLimitViewModel">Limit</see> objects to and from other
''' representations such as serialized to string.
''' </summary>
Public Class ZoneLimitTypeConverter
    Inherits TypeConverter

    Public Sub New()
    End Sub
    ''' <summary>
    ''' <para>
    ''' Determines whether converter can convert from string <paramref name="sourceType"/>.
    ''' </para>
    ''' </summary>
    Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean

        Dim canConvert As Boolean
        If sourceType Is GetType(String) Then
            canConvert = True
        Else
            canConvert = MyBase.CanConvertFrom(context, sourceType)
        End If

        Return canConvert

    End Function
    ''' <summary>
    ''' <para>
    ''' Converts from given <paramref name="value"/> to <see cref="QW6Admin.ZoneLimitViewModel">Limit</see>
    ''' object.
    ''' </para>
    ''' <para>
    ''' If conversion fails, the given <paramref name="value"/> is returned unchanged.
    ''' </para>
    ''' </summary>
    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object

        Dim converted As ZoneLimitViewModel = Nothing

        ' Trimming lets surrounding spaces typed in the grid still parse.
        If value IsNot Nothing AndAlso TypeOf value Is String Then
            converted = ZoneLimitViewModel.Parse(value.ToString.Trim())
        End If

        ' A non-string value, or text that Parse returns Nothing for, is handed back unchanged
        ' instead of raising an error. The base converter is never asked.
        Return If(converted Is Nothing, value, converted)
    End Function

    ''' <summary>
    ''' Converts given <paramref name="value">Limit</paramref> to <paramref name="destinationType"/>,
    ''' based on <paramref name="culture"/> and <paramref name="context"/>.
    ''' </summary>
    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        If destinationType Is GetType(String) Then

            If value IsNot Nothing Then
                ' The value must be a ZoneLimitViewModel here; any other type makes CType throw.
                Return CType(value, ZoneLimitViewModel).ToString
            Else
                ' Nothing shows as the default limit's text rather than an empty cell.
                Return ZoneLimitViewModel.Default.ToString
            End If

        Else

            Return MyBase.ConvertTo(context, culture, value, destinationType)

        End If

    End Function

End Class
