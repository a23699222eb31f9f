Imports System.ComponentModel

Public Class EnumEditorTypeConverter
    Inherits TypeConverter

    ''' <summary>
    ''' False tells the grid to offer no drop-down list of standard values.
    ''' </summary>
    Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return False
    End Function

    'NOTE: Does not suppport combobox on Property Grid -- but then why should it?

End Class
