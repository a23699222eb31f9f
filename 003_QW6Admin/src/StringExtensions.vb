Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions

''' <summary>
''' String forms of file checks that exist elsewhere as plain functions, and enum name formatting.
''' </summary>
Public Module StringExtensions

    <Extension>
    Public Function IsFileInUse(fileName As String) As Boolean
        Return Global.Lorvilor.QualityWindow.Domain.Extensions.IsFileInUse(fileName)
    End Function

    <Extension>
    Public Function IsValidPath(pathFileSpec As String) As Boolean
        Return Utils.IsValidPath(pathFileSpec)
    End Function

    <Extension>
    Public Function FileExists(fileName As String) As Boolean
        Return Utils.FileExists(fileName)
    End Function

    ''' <summary>
    ''' Splits an enum member name into words, e.g. "NoRestrictions" gives "No Restrictions".
    ''' </summary>
    Public Function FormatEnumName(enumName As String) As String
        Return Regex.Replace(enumName, "(?<=[a-z0-9])(?=[A-Z])", " ")
    End Function

End Module
