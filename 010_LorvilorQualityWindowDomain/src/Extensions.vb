Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices

''' <summary>
''' Pure functional (stateless) tools with Domain Knowledge.
''' </summary>
Public Module Extensions

    ''' <summary>
    ''' Win32 error codes. IsFileLocked compares them against the low 16 bits of an exception's
    ''' HRESULT.
    ''' </summary>
    Const ERROR_SHARING_VIOLATION As Integer = 32
    Const ERROR_LOCK_VIOLATION As Integer = 33

    ''' <summary>
    ''' Returns an empty string when the property has no Category attribute. Inherited attributes
    ''' are not searched.
    ''' </summary>
    <Extension()>
    Public Function GetCategoryValue(ByVal prop As PropertyInfo) As String
        Dim attributes As Object() = prop.GetCustomAttributes(GetType(CategoryAttribute), False)
        If attributes.Length > 0 Then
            Return (CType(attributes(0), CategoryAttribute)).Category
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Falls back to the property's own name when no DisplayName attribute is present.
    ''' </summary>
    <Extension()>
    Public Function GetNameValue(ByVal prop As PropertyInfo) As String
        Dim attributes As Object() = prop.GetCustomAttributes(GetType(DisplayNameAttribute), False)
        If attributes.Length > 0 Then
            Return (CType(attributes(0), DisplayNameAttribute)).DisplayName
        Else
            Return prop.Name
        End If
    End Function


    ''' <summary> 
    ''' Determines if a File is already in use by another process by 
    ''' checking the file filesystem. 
    ''' </summary> 
    ''' <param name="fileName">The file being tested.</param> 
    ''' <returns>True if file exists and in use</returns> 
    ''' <remarks>This method does not guarantee that another process won't attempt 
    ''' to access the file between the time this function checks 
    ''' the status and an attempt to open the file in this process or 
    ''' whether there might be currently one pending.</remarks> 
    Public Function IsFileInUse(ByVal fileName As String) As Boolean
        Dim inUse As Boolean = False

        Dim fileStream As System.IO.FileStream = Nothing

        ' A missing file counts as not in use.
        If File.Exists(fileName) = False Then
            Return False
        End If

        Try
            ' FileShare.None fails while any other handle is open, which produces the sharing
            ' violation. Other failures, such as access denied, leave the result False.
            fileStream = New System.IO.FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.None)
        Catch ex As Exception
            If TypeOf ex Is IO.IOException AndAlso IsFileLocked(ex) Then
                inUse = True
            End If
        Finally
            If Not fileStream Is Nothing Then
                fileStream.Close()
                fileStream.Dispose()
            End If
        End Try

        Return inUse
    End Function

    Public Sub EnsureFileIsNotInUse(ByVal fileName As String)
        If IsFileInUse(fileName) Then
            Throw System.Runtime.InteropServices.Marshal.GetExceptionForHR(&H80070000 Or ERROR_SHARING_VIOLATION)
        End If
    End Sub

    Public Function IsFileLocked(ex As Exception) As Boolean
        ' Keeps the Win32 code from an HRESULT. For example, 0x80070020 And 0xFFFF gives 0x20,
        ' which is 32.
        Dim errorCode = System.Runtime.InteropServices.Marshal.GetHRForException(ex) And ((1 << 16) - 1)

        Return errorCode = ERROR_SHARING_VIOLATION OrElse errorCode = ERROR_LOCK_VIOLATION
    End Function



    ''' <summary>
    ''' The number of a fixed limit ("F" and its value, e.g. "F12.5" or "F12,5"); 0 for any other limit.
    ''' </summary>
    <Extension()>
    Public Function GetFixedLimitValueOrDefault(ByVal limit As String) As Double
        Dim value As Double
        If limit IsNot Nothing AndAlso limit.StartsWith("F", StringComparison.OrdinalIgnoreCase) AndAlso
            PELTENOR.Shared.ParseExtensions.TryParseDouble(PELTENOR.Shared.ParseExtensions.SanitizeNumericStringToInvariantCulture(limit.Substring(1)), Globalization.CultureInfo.InvariantCulture, value) Then
            Return value
        End If
        Return 0
    End Function

    ''' <summary>
    ''' A fixed limit written again with the given format in the invariant culture ("F12,5" with "F2" gives
    ''' "F12.50"); any other limit is returned as it is.
    ''' </summary>
    <Extension()>
    Public Function NormalizeLimitStringToInvariantCulture(ByVal limit As String, ByVal format As String) As String
        If limit Is Nothing OrElse Not limit.StartsWith("F", StringComparison.OrdinalIgnoreCase) Then Return limit
        Return "F" & limit.GetFixedLimitValueOrDefault().ToString(format, Globalization.CultureInfo.InvariantCulture)
    End Function

End Module
