' Fills a property grid drop-down with the variable numbers of quantitative fields, reading them
' from the field collection service that the edited object itself provides.
Imports System.ComponentModel

Imports Lorvilor.QualityWindow.Models.Constants

Friend Class AverageFieldMemberTypeConverter
    Inherits FieldMemberTypeConverter

    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection

        Dim Instance As Object = context.Instance

        'Get correct instance if instance is array
        If TypeOf context.Instance Is Array Then

            Dim MyArray As Array = CType(context.Instance, Array)

            ' With a multi-selection, the first object decides the list for all of them; an empty
            ' array stays as the instance and fails the service provider cast below.
            If MyArray.Length > 0 Then
                Instance = MyArray.GetValue(0)
            End If

        End If

        Dim serviceProvider As IServiceProvider = TryCast(Instance, IServiceProvider)

        If serviceProvider Is Nothing Then

            ' Returns an empty list rather than Nothing, so the grid shows no choices when the
            ' object cannot supply services.
            Return New StandardValuesCollection(New Integer() {})

        Else

            Dim fieldService As FieldCollectionService = CType(
            serviceProvider.GetService(GetType(FieldCollectionService)),
                FieldCollectionService)

            'Limited to Quantitative Fields only
            Return New StandardValuesCollection(
                (From f In fieldService.GetFields()
                Where f.Type = FieldType.Quantitative
                Select f.VariableNumber).ToArray)

        End If

    End Function

End Class
