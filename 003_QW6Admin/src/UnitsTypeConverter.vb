''' <summary>
''' Gives the property grid a drop-down of unit values but still accepts typed text, because the
''' list is not exclusive. Each time the list is requested, it reloads the shared view model's units
''' and copies each item's Value into a new list.
''' </summary>
Public Class UnitsTypeConverter
    Inherits System.ComponentModel.TypeConverter

    Public Overrides Function GetStandardValuesExclusive(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return False
    End Function

    Public Overrides Function GetStandardValuesSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValues(context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
        Dim res As New List(Of String)
        AdminViewModel.Instance.Units.Load()
        For Each item As UnitItemViewModel In AdminViewModel.Instance.Units
            res.Add(item.Value)
        Next

        Return New System.ComponentModel.TypeConverter.StandardValuesCollection(res)
    End Function
End Class
