' Type converter for integer properties that hold a field's VariableNumber but are shown and typed
' as the field's display text. Each conversion resolves the object being edited, taking the first
' one when several are selected. It then asks that object, as an IServiceProvider, for a
' FieldCollectionService to look fields up in. GetStandardValues supplies the dropdown as field
' numbers, which the grid turns into names through ConvertTo. Values outside the list can still be
' typed, because the list is not exclusive.
Imports System.ComponentModel
Imports System.Globalization
Friend Class FieldMemberTypeConverter
    Inherits TypeConverter

    Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
        Return sourceType Is GetType(String) OrElse MyBase.CanConvertFrom(context, sourceType)
    End Function

    Public Overrides Function CanConvertTo(context As ITypeDescriptorContext, destinationType As Type) As Boolean
        Return destinationType Is GetType(String) OrElse MyBase.CanConvertTo(context, destinationType)
    End Function

    Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object

        ' Without a context there is no edited object from which to reach the field list, so the
        ' result falls back to 0.
        If context Is Nothing Then
            Return 0
        End If

        Dim instance = context.Instance
        ' A multi-selection arrives as an array of objects, and the first one supplies the field
        ' list for all of them.
        If TypeOf context.Instance Is Array Then
            With CType(context.Instance, Array)
                If .Length > 0 Then
                    instance = .GetValue(0)
                End If
            End With
        End If

        Dim serviceProvider = TryCast(instance, IServiceProvider)

        If serviceProvider Is Nothing Then Return 0
        Dim fcs = CType(serviceProvider.GetService(GetType(FieldCollectionService)), FieldCollectionService)

        Dim propertyType = context.PropertyDescriptor.PropertyType
        ' Nothing clears the property: it gives Nothing for Integer? properties and 0 for plain
        ' Integer ones.
        If value Is Nothing Then
            If propertyType Is GetType(Integer?) Then
                Return Nothing
            Else
                Return 0
            End If
        ElseIf TypeOf value Is Integer Then

            If propertyType Is GetType(Integer) OrElse propertyType Is GetType(Integer?) Then
                Return CInt(value)
            End If
        ElseIf TypeOf value Is String Then
            Dim fieldName = CStr(value)
            ' Matching is against each field's ToString text, exact and case-sensitive. Example:
            ' typing "5" finds a field only if one displays as "5"; otherwise an Integer property
            ' gets 0 and an Integer? property gets Nothing.
            Dim [field] = fcs.GetFields.FirstOrDefault(Function(item) item.ToString = fieldName)
            If [field] Is Nothing Then
                If propertyType Is GetType(Integer?) Then
                    Return Nothing
                Else
                    Return 0
                End If
            ElseIf propertyType Is GetType(Integer) OrElse propertyType Is GetType(Integer?) Then
                Return [field].VariableNumber
            End If
        End If

        ' Reached for other value types, or when the property is neither Integer nor Integer?.
        Return MyBase.ConvertFrom(context, culture, value)
    End Function

    Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As CultureInfo, value As Object, destinationType As Type) As Object

        If context Is Nothing Then Return MyBase.ConvertTo(context, culture, value, destinationType)

        Dim instance = context.Instance
        If TypeOf instance Is Array Then
            With CType(instance, Array)
                If .Length > 0 Then
                    instance = .GetValue(0)
                End If
            End With
        End If

        Dim serviceProvider = TryCast(instance, IServiceProvider)

        ' With no service provider, the value displays as an empty string rather than as its
        ' number.
        If serviceProvider Is Nothing Then Return ""
        Dim fcs = CType(serviceProvider.GetService(GetType(FieldCollectionService)), FieldCollectionService)

        Dim [field] As FieldViewModel
        If value Is Nothing Then
            [field] = Nothing
        ElseIf TypeOf value Is Integer Then
            Dim fieldNum = CInt(value)
            [field] = fcs.GetFields.FirstOrDefault(Function(item) item.VariableNumber = fieldNum)
        Else
            Dim fieldName = CStr(value)
            [field] = fcs.GetFields.FirstOrDefault(Function(item) item.ToString = fieldName)
        End If
        ' When no field matches, the base converter formats the raw value, so an unknown number 7
        ' shows as "7".
        If Not [field] Is Nothing AndAlso destinationType Is GetType(String) Then
            Return [field].ToString
        Else
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End If
    End Function

    Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
        ' Not exclusive, so the property grid accepts typed text that is not in the list and
        ' passes it to ConvertFrom.
        Return False
    End Function

    Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection

        Dim instance = context.Instance
        If TypeOf context.Instance Is Array Then
            With CType(context.Instance, Array)
                If .Length > 0 Then
                    instance = .GetValue(0)
                End If
            End With
        End If

        Dim serviceProvider = TryCast(instance, IServiceProvider)

        If serviceProvider Is Nothing Then Return MyBase.GetStandardValues(context)

        Dim fcs = CType(serviceProvider.GetService(GetType(FieldCollectionService)), FieldCollectionService)
        Dim fields = fcs.GetFields.AsEnumerable

        ' Example: a property marked ExcludeFieldNumbers(0, 3) gets every field's number except 0
        ' and 3.
        Dim excludages = TryCast(context.PropertyDescriptor.Attributes(GetType(ExcludeFieldNumbersAttribute)), ExcludeFieldNumbersAttribute)
        If Not excludages Is Nothing Then
            fields = fields.Where(Function([field]) Not excludages.FieldNumbers.Contains([field].VariableNumber))
        End If

        Dim fieldNumbers = fields.Select(Function([field]) [field].VariableNumber).ToArray
        Return New StandardValuesCollection(fieldNumbers)

    End Function

End Class
