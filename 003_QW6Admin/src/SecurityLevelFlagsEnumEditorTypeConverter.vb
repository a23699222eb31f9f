Imports System.ComponentModel
Imports PELTENOR.Shared
Imports System.Globalization

''' <summary>
''' Custom TypeConverter to display user-friendly, localized names for SecurityLevelFlags enum members
''' within the Property Grid.
''' </summary>
''' <remarks>
''' This converter inherits from EnumEditorTypeConverter and overrides the 
''' <see cref="ConvertTo"/> method. It checks if the value being converted to a string 
''' belongs to the SecurityLevelFlags enum. If so, it looks for a corresponding 
''' entry in the My.Resources file. If a resource string exists for the enum member 
''' (e.g., "SecurityLevelFlags_NoRestrictions"), it is displayed instead of the 
''' standard Enum member name. Otherwise, it falls back to the default formatting 
''' using <see cref="QW.Shared.StringExtensions.FormatEnumName"/>.
''' </remarks>
Public Class SecurityLevelFlagsEnumEditorTypeConverter
    Inherits EnumEditorTypeConverter

    ''' <summary>
    ''' Converts the given value object to the specified type, using the arguments.
    ''' </summary>
    ''' <param name="context">An <see cref="ITypeDescriptorContext"/> that provides a format context.</param>
    ''' <param name="culture">An optional <see cref="CultureInfo"/>. If not supplied, the current culture is assumed.</param>
    ''' <param name="value">The <see cref="Object"/> to convert. This is expected to be a SecurityLevelFlags enum member.</param>
    ''' <param name="destinationType">The <see cref="Type"/> to convert the value parameter to.</param>
    ''' <returns>
    ''' If the destinationType is a string and value is a SecurityLevelFlags enum member, 
    ''' attempts to find a localized name from resources. Otherwise, it defers to the base class behavior.
    ''' </returns>
    Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As CultureInfo, value As Object, destinationType As Type) As Object
        ' Only string output for a non-null value is handled here. Every other conversion, and
        ' Nothing, is left to EnumEditorTypeConverter.
        If destinationType Is GetType(String) AndAlso value IsNot Nothing Then
            ' A combined value whose ToString lists several member names separated by commas is
            ' handled name by name below.
            Return FormatEnumName(value.ToString())
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

    ''' <summary>
    ''' Formats the enum name, mapping specific SecurityLevelFlags names to localized resource strings.
    ''' </summary>
    ''' <param name="enumName">The string representation of the enum member (or members, if flags).</param>
    ''' <returns>The formatted, localized name (or default formatted name).</returns>
    Private Function FormatEnumName(enumName As String) As String
        ' Empty or whitespace-only text is returned unchanged, so it never reaches the resource
        ' lookup.
        If String.IsNullOrWhiteSpace(enumName) Then Return enumName

        ' Handle potential flags
        Dim names = enumName.Split(","c)
        For i = 0 To names.Length - 1
            names(i) = FormatSingleEnumName(names(i).Trim())
        Next

        ' The pieces are rejoined with ", ", e.g. "Read, Edit" becomes the two localized labels
        ' joined by a comma and a space.
        Return String.Join(", ", names)
    End Function

    ''' <summary>
    ''' Formats a single, non-flag enum name, looking for localized resources.
    ''' </summary>
    ''' <param name="enumName">The string representation of a single enum member.</param>
    ''' <returns>The formatted, localized name.</returns>
    Private Function FormatSingleEnumName(enumName As String) As String
        ' Matching is exact and case-sensitive against the enum member names. A renamed member, or
        ' a new one without its own Case and resource string, falls to the default formatting.
        Select Case enumName
            Case "NoRestrictions"
                Return My.Resources.SecurityLevelFlags_NoRestrictions
            Case "Read"
                Return My.Resources.SecurityLevelFlags_Read
            Case "Add"
                Return My.Resources.SecurityLevelFlags_Add
            Case "Edit"
                Return My.Resources.SecurityLevelFlags_Edit
            Case "Insert"
                Return My.Resources.SecurityLevelFlags_Insert
            Case "Copy"
                Return My.Resources.SecurityLevelFlags_Copy
            Case "Delete"
                Return My.Resources.SecurityLevelFlags_Delete
            Case "Views"
                Return My.Resources.SecurityLevelFlags_Views
            Case "AcknowledgeAlarm"
                Return My.Resources.SecurityLevelFlags_AcknowledgeAlarm
            ' An undefined numeric value has digits as its ToString, so it also ends up here.
            Case Else
                ' Fallback to default formatting if no specific resource is found
                Return StringExtensions.FormatEnumName(enumName)
        End Select
    End Function

End Class
