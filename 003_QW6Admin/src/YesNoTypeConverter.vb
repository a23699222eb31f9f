Imports System.ComponentModel
''' <summary>
''' Shows a Boolean property as "Yes" or "No" in the property grid and turns typed text back into a
''' Boolean.
''' </summary>
Public Class YesNoTypeConverter

    Inherits TypeConverter

    Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean

        If (sourceType Is GetType(System.String)) Then
            Return True
        End If

        Return MyBase.CanConvertFrom(context, sourceType)

    End Function

    Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object

        ' Nothing is not a String, so it falls through to the base converter.
        If (value IsNot Nothing = True AndAlso TypeOf value Is String) Then

            ' Only a leading "y" matters, ignoring case. "Yes", "y" and "yeah" give True, while
            ' "No", "true" and an empty string all give False.
            Return value.ToString.StartsWith("y", StringComparison.InvariantCultureIgnoreCase)

        End If

        Return MyBase.ConvertFrom(context, culture, value)

    End Function

    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

        If (destinationType Is GetType(System.String)) Then

            ' This is a late-bound comparison on an Object. A value of Nothing compares as False
            ' and is shown as "No".
            Return IIf(value = True, "Yes", "No")

        End If

        Return MyBase.ConvertTo(context, culture, value, destinationType)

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

    ''' <summary>
    ''' Returns the list of values that the property grid offers. 
    ''' </summary>
    ''' <returns>The standard values True and False</returns>
    ''' <remarks>NOTE: this is plugged into the property by adding the following 
    ''' attributes to the property: 
    '''   <Category("Property Types"), TypeConverter(GetType(YesNoTypeConverter))> _ 
    '''   Public Property YesNoProperty() As Boolean 
    '''</remarks>
    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection

        ' Two entries, with True first, so "Yes" appears above "No" in the drop-down.
        Dim arr(1) As Boolean

        arr(0) = True
        arr(1) = False

        ' Return the standard collection list type 
        Return New TypeConverter.StandardValuesCollection(arr)

    End Function

End Class
