' Narrows the inherited field dropdown to fields whose IsNumericField is True and keeps the base
' class's name and number conversions. As in the base class, the first selected object supplies
' the field list. Without a service provider the list is empty rather than the base default, and
' ExcludeFieldNumbers attributes are not consulted here.
Imports System.ComponentModel
Friend Class NumericFieldMemberTypeConverter
    Inherits FieldMemberTypeConverter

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

        If serviceProvider Is Nothing Then Return New StandardValuesCollection(New Integer() {})

        Dim fcs = CType(serviceProvider.GetService(GetType(FieldCollectionService)), FieldCollectionService)
        Dim validFieldNumbers = fcs.GetFields.
            Where(Function(item) item.IsNumericField).
            Select(Function(item) item.VariableNumber)
        Return New StandardValuesCollection(validFieldNumbers.ToArray)

    End Function

End Class
