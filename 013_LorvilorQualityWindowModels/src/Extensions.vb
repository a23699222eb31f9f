''' <summary>
''' Extension methods
''' </summary>
Public Module Extensions

    ''' <summary>
    ''' Replaces every match using ordinal ignore-case comparison, so "QWTOOL." matches as well
    ''' as "QWTool."; culture rules do not apply.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Sub ReplaceCaseInsensitive(sb As Text.StringBuilder, oldValue As String, newValue As String)
        Dim sbIdx As Integer = sb.ToString().IndexOf(oldValue, StringComparison.OrdinalIgnoreCase)
        Do Until sbIdx = -1
            sb.Remove(sbIdx, oldValue.Length)
            sb.Insert(sbIdx, newValue)
            ' The search resumes after the inserted text, so a newValue that contains oldValue
            ' is not replaced again and the loop ends.
            sbIdx = sb.ToString.IndexOf(oldValue, sbIdx + newValue.Length, StringComparison.OrdinalIgnoreCase)
        Loop
    End Sub

    ''' <summary>
    ''' Gets a value from a dictionary or returns a default value if the key doesn't exist.
    ''' </summary>
    ''' <param name="dict">The dictionary to get the value from</param>
    ''' <param name="key">The key to look for</param>
    ''' <param name="defaultValue">The default value to return if the key doesn't exist. Defaults to empty string.</param>
    ''' <returns>The value associated with the key if it exists, otherwise returns defaultValue</returns>
    <Runtime.CompilerServices.Extension>
    Public Function GetValueOrDefault(dict As Dictionary(Of String, String), key As String,
                                      Optional defaultValue As String = "") As String
        ' A Nothing dictionary gives defaultValue, but a Nothing key still throws
        ' ArgumentNullException from TryGetValue.
        If dict Is Nothing Then
            Return defaultValue
        End If

        Dim result As String = Nothing
        If dict.TryGetValue(key, result) Then
            Return result
        Else
            Return defaultValue
        End If
    End Function

End Module
