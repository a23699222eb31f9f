' Converts SecurityLevelFlags to and from a compact letter code for TypeConverter users such as
' property grids. ConvertTo writes one letter per set flag in a fixed order. ConvertFrom reads
' letters in any order and case back into flags, so a code written by ConvertTo reads back as the
' same flags.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Text

Public Class SecurityLevelEnumConverter
    Inherits EnumConverter

    Public Sub New()
        MyBase.New(GetType(SecurityLevelFlags))
    End Sub

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        If destinationType = GetType(String) AndAlso TypeOf value Is SecurityLevelFlags Then
            Dim Level As SecurityLevelFlags = CType(value, SecurityLevelFlags)

            ' NoRestrictions becomes an empty string. Otherwise the letters follow the order T, A,
            ' E, I, C, D, V, X, so Read plus Edit plus Delete gives "TED".
            If (Level = SecurityLevelFlags.NoRestrictions) Then Return ""

            Dim sb As New StringBuilder()
            If (Level.HasFlag(SecurityLevelFlags.Read)) Then sb.Append("T")
            If (Level.HasFlag(SecurityLevelFlags.Add)) Then sb.Append("A")
            If (Level.HasFlag(SecurityLevelFlags.Edit)) Then sb.Append("E")
            If (Level.HasFlag(SecurityLevelFlags.Insert)) Then sb.Append("I")
            If (Level.HasFlag(SecurityLevelFlags.Copy)) Then sb.Append("C")
            If (Level.HasFlag(SecurityLevelFlags.Delete)) Then sb.Append("D")
            If (Level.HasFlag(SecurityLevelFlags.Views)) Then sb.Append("V")
            If (Level.HasFlag(SecurityLevelFlags.AcknowledgeAlarm)) Then sb.Append("X")

            Return sb.ToString()
        End If

        ' Any other value or target type falls back to the standard EnumConverter behaviour.
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

    ''' <summary>
    ''' Each letter found anywhere in the text, in any case, adds its flag, while repeats and other
    ''' characters are ignored, so "det" gives Read, Edit and Delete. A non-string or blank value
    ''' returns NoRestrictions instead of calling the base converter.
    ''' </summary>
    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
        Dim Level As SecurityLevelFlags = SecurityLevelFlags.NoRestrictions
        If TypeOf value Is String Then
            Dim st As String = value.ToString()
            If Not String.IsNullOrWhiteSpace(st) Then
                If (st.IndexOf("T", StringComparison.InvariantCultureIgnoreCase) <> -1) Then Level = Level Or SecurityLevelFlags.Read
                If (st.IndexOf("A", StringComparison.InvariantCultureIgnoreCase) <> -1) Then Level = Level Or SecurityLevelFlags.Add
                If (st.IndexOf("E", StringComparison.InvariantCultureIgnoreCase) <> -1) Then Level = Level Or SecurityLevelFlags.Edit
                If (st.IndexOf("I", StringComparison.InvariantCultureIgnoreCase) <> -1) Then Level = Level Or SecurityLevelFlags.Insert
                If (st.IndexOf("C", StringComparison.InvariantCultureIgnoreCase) <> -1) Then Level = Level Or SecurityLevelFlags.Copy
                If (st.IndexOf("D", StringComparison.InvariantCultureIgnoreCase) <> -1) Then Level = Level Or SecurityLevelFlags.Delete
                If (st.IndexOf("V", StringComparison.InvariantCultureIgnoreCase) <> -1) Then Level = Level Or SecurityLevelFlags.Views
                If (st.IndexOf("X", StringComparison.InvariantCultureIgnoreCase) <> -1) Then Level = Level Or SecurityLevelFlags.AcknowledgeAlarm
            End If
        End If
        Return Level
    End Function

End Class
