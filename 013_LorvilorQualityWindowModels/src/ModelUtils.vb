Imports System.IO
Imports System.Text
Imports QW.Logging
Imports PELTENOR.Shared
Imports PELTENOR.LegacyCOM.Interop.QWCOMSrv60

''' <summary>
''' Stateless shared helpers for the models. The only shared field is the logger, which is used
''' when releasing COM objects.
''' </summary>
Public Class ModelUtils

    Private Shared ReadOnly _Logger As QWLogger = New QWLogger(GetType(ModelUtils))

    ''' <summary>
    ''' Determines if the specified file path is valid
    ''' </summary>
    Public Shared Function IsValidFilePath(filePath As String) As Boolean
        ' A null/empty/whitespace path is never valid
        If String.IsNullOrWhiteSpace(filePath) Then
            Return False
        End If

        ' Check for simple ':' usage which would otherwise
        ' pass the Io.Path.GetInvalidPathChars() filter.
        If filePath.Contains(":") AndAlso Not Path.IsPathRooted(filePath) Then
            ' IsPathRooted only looks at the start of the path. So "C:\data" passes here,
            ' while "data:1" or "notes:x.txt" returns False.
            Return False
        End If

        ' Check for rest of invalid chars
        Dim invalidChars As Char() = Path.GetInvalidPathChars()
        ' On .NET Framework 4.8 this set holds '"', '<', '>', '|' and control characters. The
        ' wildcards '*' and '?' are not in it, so they pass.
        Dim charPos As Integer = filePath.IndexOfAny(invalidChars)
        If charPos <> -1 Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Is file located in same directory as <paramref name="basePath"/> then a relative path is returned.
    ''' Otherwise the full path <paramref name="filePath"/> is returned.
    ''' </summary>
    Public Shared Function PathRelative(basePath As String, filePath As String) As String
        ' Null or empty input comes back unchanged, so a Nothing filePath returns Nothing
        ' rather than throwing.
        If (String.IsNullOrEmpty(filePath) Or String.IsNullOrEmpty(basePath)) Then
            Return filePath
        End If

        ' Values accepted by IsKnownProtocol are never relativized. Inputs of two characters
        ' or fewer skip that check.
        If (filePath.Length > 2 AndAlso QWCOMSrvClassWrapper.IsKnownProtocol(filePath)) Then
            Return filePath
        End If

        ' Normalize directory names
        Dim normalizedBase As String = GetDirectoryNameOrRoot(basePath)
        ' Appending the separator gives both sides the same shape, so a root such as "C:\" and
        ' a folder such as "C:\Data" compare consistently.
        If Not (normalizedBase.EndsWith(Path.DirectorySeparatorChar.ToString())) Then
            normalizedBase += Path.DirectorySeparatorChar.ToString()
        End If

        Dim normalizedTest As String = filePath
        If Not (String.IsNullOrEmpty(normalizedTest)) Then
            normalizedTest = GetDirectoryNameOrRoot(filePath)
            If Not (normalizedTest.EndsWith(Path.DirectorySeparatorChar.ToString())) Then
                normalizedTest += Path.DirectorySeparatorChar.ToString()
            End If
        End If

        ' Compare the normalized directories
        If normalizedBase.Equals(normalizedTest, StringComparison.InvariantCultureIgnoreCase) Then
            Return Path.GetFileName(filePath)
        End If

        ' Not the same directory
        Return filePath
    End Function

    ''' <summary>
    ''' Change file extension of full path or filename.
    ''' Supports changing extensions to the QualityWindow6 file types.
    ''' </summary>
    Public Shared Function ChangeQWExtension(templateFileName As String, extension As String) As String
        If Not extension.StartsWith(".") Then
            extension = "." & extension
        End If
        ' Only the last character of the whole name is checked. "Plant.qwt6" with "qws" gives
        ' "Plant.qws6", and "Plant6" with no extension also gets the "6".
        If templateFileName.EndsWith("6") Then
            extension &= "6"
        End If
        Return Path.ChangeExtension(templateFileName, extension)
    End Function

    ''' <summary>
    ''' Each pattern starts with a double quote, so only names directly after an opening quote
    ''' count. This list must match the replacements in UpdateScriptReferences.
    ''' </summary>
    Public Shared Function HasScriptReferencesToUpdate(script As String) As Boolean
        If script.IndexOf("""QWAccessClass.QWAccess""", StringComparison.CurrentCultureIgnoreCase) <> -1 OrElse
            script.IndexOf("""QWAccessClass.", StringComparison.CurrentCultureIgnoreCase) <> -1 OrElse
            script.IndexOf("""QWTool.", StringComparison.CurrentCultureIgnoreCase) <> -1 OrElse
            script.IndexOf("""QWTextClass.", StringComparison.CurrentCultureIgnoreCase) <> -1 OrElse
            script.IndexOf("""QWLogView.", StringComparison.CurrentCultureIgnoreCase) <> -1 OrElse
            script.IndexOf("""prjQWSelect.", StringComparison.CurrentCultureIgnoreCase) <> -1 OrElse
            script.IndexOf("""QWLicense.", StringComparison.CurrentCultureIgnoreCase) <> -1 OrElse
            script.IndexOf("""QWRep.", StringComparison.CurrentCultureIgnoreCase) <> -1 OrElse
            script.IndexOf("""QWComSrv.", StringComparison.CurrentCultureIgnoreCase) <> -1 OrElse
            script.IndexOf("""QWSQL.", StringComparison.CurrentCultureIgnoreCase) <> -1 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Replace legacy script references with the new V6 names.
    ''' As well as adding a comment at the top of the script.
    ''' </summary>
    Public Shared Function UpdateScriptReferences(script As String, userName As String) As String
        ' The header is added only when the marker is absent. A replaced name such as
        ' "QWTool60." no longer matches "QWTool.", so a second run changes nothing more.
        Dim sb As New Text.StringBuilder()
        If Not script.Contains("#QWSCRIPT:V6_REFERENCES_UPDATED#") Then
            sb.AppendLine("' **************************************************************************************************************************************************************")
            ' The check above searches for this exact marker text. Changing it here would add
            ' a new header on every run.
            sb.AppendLine($"' [{DateTime.Now}] #QWSCRIPT:V6_REFERENCES_UPDATED# - Script references automatically updated by {userName} on machine {Environment.MachineName} (do not remove)")
            sb.AppendLine("' **************************************************************************************************************************************************************")
            sb.AppendLine()
        End If

        sb.Append(script)
        ' This must run before the general "QWAccessClass." replacement. Otherwise
        ' "QWAccessClass.QWAccess" would become "QWAccess60.QWAccess" instead of
        ' "QWAccess60.Connection".
        sb.ReplaceCaseInsensitive("""QWAccessClass.QWAccess""", """QWAccess60.Connection""")
        sb.ReplaceCaseInsensitive("""QWAccessClass.", """QWAccess60.")
        sb.ReplaceCaseInsensitive("""QWTool.", """QWTool60.")
        sb.ReplaceCaseInsensitive("""QWTextClass.", """QWText60.")
        sb.ReplaceCaseInsensitive("""QWLogView.", """QWLogView60.")
        sb.ReplaceCaseInsensitive("""prjQWSelect.", """QWSelect60.")
        sb.ReplaceCaseInsensitive("""QWLicense.", """QWLicense60.")
        sb.ReplaceCaseInsensitive("""QWRep.", """QWRep60.")
        sb.ReplaceCaseInsensitive("""QWComSrv.", """QWComSrv60.")
        sb.ReplaceCaseInsensitive("""QWSQL.", """QWSQL60.")

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Attempts to open file with exclusive access.
    ''' Use in a Using statement; when the returned file stream or references to it are disposed, the file lock will be released.
    ''' Returns Nothing if the file cannot be opened.
    ''' </summary>
    Public Shared Function TryGetExclusiveLock(filePath As String) As FileStream
        ' FileMode.Open never creates the file. A missing or already open file raises an
        ' IOException and gives Nothing, but other failures, such as access denied, still
        ' throw.
        Try
            Return New FileStream(filePath, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        Catch ex As IOException
            Return Nothing
        End Try
    End Function

    ' Helper method to handle COM object release
    Public Shared Sub SafeReleaseComObject(Of T As Class)(ByRef comObject As T, Optional className As String = Nothing)
        If comObject IsNot Nothing AndAlso
           System.Runtime.InteropServices.Marshal.IsComObject(comObject) Then
            Try
                ' The return value is the remaining RCW reference count, where 0 means this
                ' was the last reference.
                Dim rcwCount As Integer = System.Runtime.InteropServices.Marshal.ReleaseComObject(comObject)
                _Logger.LogDebug("[{name}], COM object released. '{className}' RCW Count: {count}", "SafeReleaseComObject", className, rcwCount)
            Catch ex As Exception
                _Logger.LogError(ex, "[{name}], Error releasing COM object: {ex.Message}. '{className}'", "SafeReleaseComObject", ex.Message, className)
            Finally
                ' This runs even when the release failed, so the caller's variable is cleared
                ' either way.
                comObject = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Return the path or root for a full path
    ''' </summary>
    ''' <param name="fullPath">Full path to get</param>
    ''' <returns>Path or root</returns>
    ''' <remarks>
    ''' Prevents exceptions raised by using the System.IO.Path.GetDirectoryName with 'C:\' full path
    ''' </remarks>
    Public Shared Function GetDirectoryNameOrRoot(fullPath As String) As String
        ' When GetDirectoryNameSafe gives Nothing, the path root is returned instead, for
        ' example "C:\" for "C:\".
        Return If(PathUtils.GetDirectoryNameSafe(fullPath), Path.GetPathRoot(fullPath))
    End Function
End Class
