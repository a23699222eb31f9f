' Helpers for a file-based data provider. RefreshTransactionLog rewrites a CSV transaction log
' into a new field layout. CopyReplace and CopyFile copy files, clearing read-only attributes
' first. Small converters move field types, report types, limits, view filters, sort keys, numbers
' and booleans between codes or text and model values. LoadUnits and SaveUnits read and write a
' unit list. MigrateApplicationExtraFiles, GetFileNamesForModel and AbsolutePath share the
' process-wide current directory: AbsolutePath resolves bare file names against whatever directory
' the others set last, so the SetCurrentDirectory call must come before AbsolutePath is used.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms
Imports CsvHelper
Imports CsvHelper.Configuration
Imports Lorvilor.QualityWindow.Models
Imports Lorvilor.QualityWindow.Models.ViewFilterModel
Imports Lorvilor.QualityWindow.Models.ViewSortModel
Imports QW.Logging
Imports PELTENOR.Shared

Partial Public Class LegacyDataProvider
    Inherits DataProvider

    ''' <summary>
    ''' Copies each input record to the output file. The first newModel.Fields.Count columns follow
    ''' the new layout, and every column from oldCount onward is appended as-is. Past the variable
    ''' columns, the code reads columns oldCount+1 and oldCount+2 as a part key and column
    ''' oldCount+3 as a record type. The token allows cancellation, and NotifyProgress reports
    ''' progress.
    ''' </summary>
    Private Sub RefreshTransactionLog(ByVal newModel As ApplicationSchemaModel, ByVal inputLogFileName As String,
                                      ByVal outputLogFileName As String, Optional ByVal oldModel As ApplicationSchemaModel = Nothing,
                                      Optional token As Threading.CancellationToken = Nothing)

        ' Unusable arguments return without creating or touching the output file.
        If String.IsNullOrEmpty(inputLogFileName) OrElse Not File.Exists(inputLogFileName) OrElse
            String.IsNullOrEmpty(outputLogFileName) OrElse newModel Is Nothing OrElse newModel.Fields.Count = 0 Then Return

        Dim buffer As String

        ' Sets the number of leading variable columns in each input record. Without an old model,
        ' the layout is taken to be unchanged.
        Dim oldCount = If(oldModel Is Nothing, newModel.Fields.Count, oldModel.Fields.Count)

        ' Maps each old FieldID to its column index, so old fields with IDs 7 and 3 give {7→0,
        ' 3→1}. A duplicate FieldID makes Dictionary.Add throw before any file is opened.
        Dim oldFieldPosIndex As New Dictionary(Of Integer, Integer)
        If oldModel IsNot Nothing Then
            For i As Integer = 0 To oldModel.Fields.Count - 1
                Dim fieldPosIndexValue As Integer = oldModel.Fields(i).FieldID
                oldFieldPosIndex.Add(fieldPosIndexValue, i)
            Next
        End If

        ' The reader and writer share this setup: no header row, trimmed fields, and invariant
        ' culture, so numbers are written with a dot decimal separator.
        Dim csvConfig As New CsvConfiguration(CultureInfo.InvariantCulture) With {
            .HasHeaderRecord = False,
            .TrimOptions = TrimOptions.Trim
        }

        ' A default token never signals, so calls without a token are never cancelled here.
        token.ThrowIfCancellationRequested()

        Using logFileStream As New FileStream(inputLogFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            ' FileMode.Create truncates an existing output file. Both streams allow other
            ' processes to keep reading and writing.
            Using outputFileStream As New FileStream(outputLogFileName, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                Using reader As New StreamReader(logFileStream, System.Text.Encoding.Default)
                    Using writer As New StreamWriter(outputFileStream, System.Text.Encoding.Default)
                        Using csvReader As New CsvDataReader(New CsvReader(reader, csvConfig, False))
                            Using csvWriter As New CsvWriter(writer, csvConfig, False)

                                Dim fileSize = logFileStream.Length
                                Dim partNo As String = ""
                                Dim currentPart As String = ""
                                Dim recordType As String = ""
                                Dim lastProgress As Integer = -1

                                Try
                                    Do While csvReader.Read()

                                        token.ThrowIfCancellationRequested()

                                        ' StreamReader reads ahead in buffers, so the stream
                                        ' position can run ahead of the record just parsed, and
                                        ' the percentage is approximate.
                                        Dim pos = reader.BaseStream.Position
                                        Dim overallProgress = CInt((pos / fileSize) * 100)

                                        ' Reports only at multiples of 5 and only once per value.
                                        ' Example: position 512,000 of 1,024,000 gives 50. Because
                                        ' the position jumps in buffer-sized steps, some multiples
                                        ' may never be reported.
                                        If overallProgress > 0 AndAlso overallProgress Mod 5 = 0 AndAlso overallProgress <> lastProgress Then
                                            lastProgress = overallProgress
                                            NotifyProgress($"Refreshing Transaction Log ({pos:N0} bytes of {fileSize:N0})...", overallProgress
                                                          )
                                        End If

                                        ' Only records with all four trailing columns take part in
                                        ' duplicate skipping. Shorter records clear currentPart,
                                        ' so the record after them is always kept.
                                        If csvReader.FieldCount >= (oldCount + 4) Then

                                            ' Example: with oldCount 5, columns 6 and 7 are joined
                                            ' into the key and column 8 is the record type. Column
                                            ' 5 is not part of the key.
                                            partNo = $"{csvReader.GetString(oldCount + 1)}" & $"{csvReader.GetString(oldCount + 2)}"
                                            recordType = csvReader.GetString(oldCount + 3).Trim()

                                            ' Skips a record only when its part key equals that of
                                            ' the last kept record and its type is "E" in any
                                            ' case. For keys A, A(E), A(E), B, the first A and B
                                            ' are kept. The very first record is always kept, even
                                            ' when it is an E record.
                                            If currentPart = "" OrElse partNo <> currentPart OrElse recordType.ToUpper() <> "E" Then
                                                currentPart = partNo
                                            Else
                                                Continue Do
                                            End If

                                        Else
                                            partNo = ""
                                            currentPart = partNo
                                        End If

                                        For fieldPosIndexValueNew As Integer = 0 To newModel.Fields.Count - 1

                                            buffer = ""
                                            If oldModel Is Nothing Then
                                                ' Copies the same column index. A record with fewer
                                                ' columns than the new model makes GetValue throw,
                                                ' and the outer handler logs it and ends the
                                                ' refresh.
                                                buffer = CStr(csvReader.GetValue(fieldPosIndexValueNew))
                                            Else
                                                Dim currentPosNewFile As Integer = newModel.Fields(fieldPosIndexValueNew).FieldID
                                                ' A FieldID of -1 has no source column, so that
                                                ' field is written empty.
                                                If currentPosNewFile <> -1 Then
                                                    Try
                                                        ' An ID missing from the old map, or an unreadable
                                                        ' column, is logged and written empty, so one bad
                                                        ' mapping does not stop the rewrite. Example: new
                                                        ' IDs 3, -1, 7 with the map above write old column
                                                        ' 1, an empty field, then old column 0.
                                                        buffer = csvReader.GetValue(oldFieldPosIndex(currentPosNewFile))
                                                    Catch ex As Exception
                                                        LogException(ex)
                                                    End Try
                                                End If
                                            End If

                                            buffer = buffer?.Trim()

                                            ' Measured field types are reparsed and rewritten as
                                            ' Double, which normalizes their text. Blank or
                                            ' unparseable values become empty fields. Other types
                                            ' are written trimmed.
                                            If newModel.Fields(fieldPosIndexValueNew).Type = Constants.FieldType.Numeric OrElse
                                                newModel.Fields(fieldPosIndexValueNew).Type = Constants.FieldType.Angle OrElse
                                                newModel.Fields(fieldPosIndexValueNew).Type = Constants.FieldType.Coordinate OrElse
                                                newModel.Fields(fieldPosIndexValueNew).Type = Constants.FieldType.RunoutTotalIndicatorReading Then
                                                Dim numericValue As Double
                                                If Not String.IsNullOrWhiteSpace(buffer) AndAlso ParseExtensions.TryParseDouble(buffer, numericValue) Then
                                                    csvWriter.WriteField(Of Double)(numericValue)
                                                Else
                                                    csvWriter.WriteField(String.Empty)
                                                End If
                                            Else
                                                csvWriter.WriteField(buffer)
                                            End If

                                        Next ' variable

                                        ' Appends the trailing columns unchanged apart from
                                        ' trimming. Each output record has the new field count
                                        ' plus (input field count − oldCount) columns.
                                        For i As Integer = oldCount To csvReader.FieldCount - 1
                                            buffer = CStr(csvReader.GetValue(i))
                                            csvWriter.WriteField(buffer?.Trim())
                                        Next

                                        csvWriter.NextRecord()

                                    Loop
                                Catch excOperation As OperationCanceledException
                                    Throw
                                Catch exception As Exception
                                    LogException(exception)
                                    Throw
                                End Try

                            End Using
                        End Using
                    End Using
                End Using
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Copies only when overwrite is set or the destination is missing. When offerRetry is set, an
    ''' IOException whose message mentions "network" shows a Retry/Cancel box: Retry repeats the
    ''' copy and Cancel rethrows. Without offerRetry, that exception is rethrown unlogged. All other
    ''' errors are logged and rethrown.
    ''' </summary>
    Private Sub CopyReplace(ByVal srcFile As String, ByVal destFile As String, Optional ByVal overwrite As Boolean = True, Optional ByVal offerRetry As Boolean = False)
        Dim fInfo As New FileInfo(srcFile)

        If Not fInfo.Exists Then Return

        ' Resets the source's own attributes as well, so a read-only source stops being read-only.
        fInfo.Attributes = FileAttributes.Normal

        'First, unlock any read-only files in the destination.
        If File.Exists(destFile) Then File.SetAttributes(destFile, FileAttributes.Normal)

        If overwrite OrElse Not File.Exists(destFile) Then

            Dim ops As New FileOperations()

            Dim retried As Boolean = True
            ' Loops only after the user picks Retry. Success clears the flag.
            Do While retried

                Try
                    ops.CopyFileWithRetry(fInfo, destFile)
                    retried = False
                Catch ioExc As IOException When ioExc.Message.ToLower().Contains("network")
                    If Not offerRetry Then
                        Throw
                    ElseIf MessageBox.Show("A network error occurred while copying the following file:" & ControlChars.NewLine & destFile & ControlChars.NewLine & ControlChars.NewLine &
                                           ioExc.Message & ControlChars.NewLine & ControlChars.NewLine & "Please ensure this location is available." & ControlChars.NewLine &
                                           ControlChars.NewLine & "Do you wish to retry?", "Error", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = DialogResult.Cancel Then
                        retried = False
                        Throw
                    End If
                Catch exc As Exception
                    LogException(exc)
                    Throw
                End Try

            Loop

        End If
    End Sub

    ''' <summary>
    ''' Works like CopyReplace but always overwrites, has no retry prompt, and logs any failure
    ''' before rethrowing.
    ''' </summary>
    Private Sub CopyFile(ByVal srcFile As String, ByVal dstFile As String)
        Dim fInfo As New FileInfo(srcFile)

        If Not fInfo.Exists Then Return

        ' first, unlock any read-only files in the destination.
        fInfo.Attributes = FileAttributes.Normal

        If File.Exists(dstFile) Then File.SetAttributes(dstFile, FileAttributes.Normal)
        'Copy source file to destination.
        Dim ops As New FileOperations()
        Try
            ops.CopyFileWithRetry(fInfo, dstFile)
        Catch exc As Exception
            LogException(exc)
            Throw exc
        End Try
    End Sub

    ''' <summary>
    ''' Turns a field type into its one-letter code. Unlisted types become "T", so they read back as
    ''' Trait.
    ''' </summary>
    Private Function ConvertFieldType(ByVal value As Constants.FieldType) As String
        Select Case value
            Case Constants.FieldType.Trait : Return "T"
            Case Constants.FieldType.Part : Return "P"
            Case Constants.FieldType.Lot : Return "L"
            Case Constants.FieldType.Numeric : Return "N"
            Case Constants.FieldType.Angle : Return "A"
            Case Constants.FieldType.RunoutTotalIndicatorReading : Return "R"
            Case Constants.FieldType.Coordinate : Return "C"
            Case Else : Return "T"
        End Select
    End Function

    ''' <summary>
    ''' Matching ignores case, and unknown codes become Trait. A Nothing argument throws on ToUpper.
    ''' </summary>
    Private Function ConvertFieldTypeString(ByVal value As String) As Constants.FieldType
        Select Case value.ToUpper()
            Case "T" : Return Constants.FieldType.Trait
            Case "P" : Return Constants.FieldType.Part
            Case "L" : Return Constants.FieldType.Lot
            Case "N" : Return Constants.FieldType.Numeric
            Case "A" : Return Constants.FieldType.Angle
            Case "R" : Return Constants.FieldType.RunoutTotalIndicatorReading
            Case "C" : Return Constants.FieldType.Coordinate
            Case Else : Return Constants.FieldType.Trait
        End Select
    End Function

    ''' <summary>
    ''' Gives the report-type code. Results is written as "VT".
    ''' </summary>
    Private Function ConvertReportType(ByVal value As Constants.ReportType) As String
        Select Case value
            Case Constants.ReportType.Values : Return "V"
            Case Constants.ReportType.Results : Return "VT"
            Case Constants.ReportType.A : Return "A"
            Case Constants.ReportType.A1 : Return "A1"
            Case Constants.ReportType.A3 : Return "A3"
            Case Constants.ReportType.A5 : Return "A5"
            Case Constants.ReportType.A10 : Return "A10"
            Case Constants.ReportType.A20 : Return "A20"
            Case Constants.ReportType.A30 : Return "A30"
            Case Else : Return 0
        End Select
    End Function

    ''' <summary>
    ''' Matching ignores case, and unknown codes fall back to Values.
    ''' </summary>
    Private Function ConvertReportTypeString(ByVal value As String) As Constants.ReportType
        Select Case value.ToUpper()
            Case "V" : Return Constants.ReportType.Values
            Case "VT" : Return Constants.ReportType.Results
            Case "A" : Return Constants.ReportType.A
            Case "A1" : Return Constants.ReportType.A1
            Case "A3" : Return Constants.ReportType.A3
            Case "A5" : Return Constants.ReportType.A5
            Case "A10" : Return Constants.ReportType.A10
            Case "A20" : Return Constants.ReportType.A20
            Case "A30" : Return Constants.ReportType.A30
            Case Else : Return Constants.ReportType.Values
        End Select
    End Function

    ''' <summary>
    ''' Only a fixed limit ("F") carries a number, formatted with the current culture. Example:
    ''' ("F", 12.5) gives "F12.5" and ("B", 3) gives "B".
    ''' </summary>
    Private Function JoinLimit(ByVal flag As String, ByVal value As Double) As String
        Dim result As String = flag
        If flag.Equals("F", StringComparison.OrdinalIgnoreCase) Then
            result = flag & value.ToString()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Blank input means flag "B" with value 0. Text starting with F or f gives flag "F" plus
    ''' GetFixedLimitValueOrDefault's value. Anything else keeps only its first character, in its
    ''' own case, with value 0.
    ''' </summary>
    Private Sub ParseLimit(ByVal limit As String, ByRef flag As String, ByRef value As Double)

        If String.IsNullOrWhiteSpace(limit) Then
            flag = "B"
            value = 0
            Return
        End If

        If limit.StartsWith("F", StringComparison.OrdinalIgnoreCase) Then
            flag = "F"
            value = limit.GetFixedLimitValueOrDefault()
            Return
        End If

        flag = limit.Substring(0, 1)
        value = 0
    End Sub

    ''' <summary>
    ''' Resolves relative names against the current directory set by callers. Paths that ModelUtils
    ''' rejects are returned unchanged.
    ''' </summary>
    Private Function AbsolutePath(ByVal relativePath As String) As String

        If Not ModelUtils.IsValidFilePath(relativePath) Then Return relativePath
        Return Path.GetFullPath(relativePath)

    End Function

    ''' <summary>
    ''' Prefers the related-file list from the loaded schema. If the file or schema is missing, it
    ''' sets the current directory to the file's folder and derives the names from the file name
    ''' alone.
    ''' </summary>
    Private Function GetFileNamesForModel(ByVal srcFileName As String) As Dictionary(Of String, String)
        If File.Exists(srcFileName) Then

            Dim appSchemaModel = LoadApplicationSchema(srcFileName)
            If appSchemaModel IsNot Nothing Then Return appSchemaModel.GetRelatedApplicationFiles
        End If
        'If the application schema model does not exists, it extracts the files right from the file name
        Directory.SetCurrentDirectory(ModelUtils.GetDirectoryNameOrRoot(srcFileName))
        Return ApplicationSchemaModel.GetRelatedApplicationFiles(srcFileName)
    End Function

    Private Function GetFileNamesForModel(ByVal model As ApplicationSchemaModel) As Dictionary(Of String, String)
        ' A Nothing model gives Nothing.
        Return model?.GetRelatedApplicationFiles
    End Function

    ''' <summary>
    ''' Expects six comma-separated parts: logic, open bracket, variable number, condition, value,
    ''' closed bracket. Splitting on plain commas breaks a quoted value that contains a comma, and
    ''' fewer than six parts make Array.Copy throw.
    ''' </summary>
    Private Function ParseViewFilterCsv(ByVal buffer As String) As ViewFilterModel
        Dim strAddFilter As String() = CType(Array.CreateInstance(GetType(String), 6), String())
        If Not String.IsNullOrEmpty(buffer) Then Array.Copy(buffer.Split(","c), strAddFilter, 6)

        For i As Integer = 0 To strAddFilter.Length - 1
            ' An empty buffer leaves every slot Nothing, so each becomes "" before the quotes are
            ' trimmed.
            If String.IsNullOrEmpty(strAddFilter(i)) Then strAddFilter(i) = ""
            strAddFilter(i) = strAddFilter(i).Trim(""""c)
        Next

        Dim filter As New ViewFilterModel
        ' Unknown logic text leaves the model's default Logic.
        Select Case strAddFilter(0).ToUpper
            Case "NONE" : filter.Logic = LogicConstants.None
            Case "AND" : filter.Logic = LogicConstants.[And]
            Case "OR" : filter.Logic = LogicConstants.[Or]
        End Select
        filter.OpenBracket = strAddFilter(1)
        ' A blank variable keeps the default, and non-numeric text makes CInt throw.
        If strAddFilter(2) <> "" Then filter.Variable = CInt(strAddFilter(2))
        filter.Condition = strAddFilter(3)
        filter.Value = strAddFilter(4)
        filter.ClosedBracket = strAddFilter(5)

        Return filter
    End Function

    ''' <summary>
    ''' Parses "variable:order", so "4:1" gives Variable 4 with order value 1. A missing colon, or
    ''' one at the start, returns a default sort. Non-numeric parts make Integer.Parse throw.
    ''' </summary>
    Private Function ParseViewSortString(ByVal buffer As String) As ViewSortModel
        Dim sort As New ViewSortModel

        Dim chrInd As Integer = buffer.IndexOf(":")
        If chrInd > 0 Then
            sort.Variable = Integer.Parse(buffer.Substring(0, chrInd))
            sort.Order = CType(Integer.Parse(buffer.Substring(chrInd + 1)), ViewSortOrderConstants)
        End If

        Return sort
    End Function

    ''' <summary>
    ''' A name whose directory part comes back empty is combined with basePath, and a name with a
    ''' directory is used as given. The two results are then compared ordinally, ignoring case, with
    ''' no further normalization.
    ''' </summary>
    Private Function ComparePathFileName(basePath As String, firstFile As String, secondFile As String) As Boolean
        Dim str_path1 As String = ""
        Dim str_path2 As String = ""
        If Not String.IsNullOrEmpty(firstFile) Then
            str_path1 = ModelUtils.GetDirectoryNameOrRoot(firstFile)
        End If
        If Not String.IsNullOrEmpty(secondFile) Then
            str_path2 = ModelUtils.GetDirectoryNameOrRoot(secondFile)
        End If

        If String.IsNullOrEmpty(str_path1) Then
            str_path1 = Path.Combine(basePath, If(firstFile, ""))
        Else
            str_path1 = firstFile
        End If
        If String.IsNullOrEmpty(str_path2) Then
            str_path2 = Path.Combine(basePath, If(secondFile, ""))
        Else
            str_path2 = secondFile
        End If
        Return (String.Equals(str_path1, str_path2, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Failure returns 0, which cannot be told apart from a parsed "0".
    ''' </summary>
    Private Function TryParseInt32(ByVal value As String) As Integer
        Dim i_parsed As Integer = Nothing
        If Integer.TryParse(value, i_parsed) Then
            Return i_parsed
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Like TryParseInt32: unparseable text gives 0.
    ''' </summary>
    Private Function TryParseDouble(ByVal provider As IFormatProvider, ByVal value As String) As Double
        Dim d_parsed As Double = Nothing
        If ParseExtensions.TryParseDouble(value, provider, d_parsed) Then
            Return d_parsed
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Checks in order: an integer is true only when above 0, so "0" and "-1" are false; then
    ''' "true" or "false" in any case; then "YES" or "Y" in any case. Everything else is false.
    ''' </summary>
    Private Function TryParseBoolean(ByVal value As String) As Boolean

        If String.IsNullOrEmpty(value) Then Return False

        value = value.Trim()

        Dim i_parsed As Integer
        Dim b_parsed As Boolean

        If Integer.TryParse(value, i_parsed) Then
            Return (i_parsed > 0)
        ElseIf Boolean.TryParse(value, b_parsed) Then
            Return b_parsed
        Else
            value = value.ToUpper()
            If value.Equals("YES") Then
                Return True
            Else
                Return value.Equals("Y")
            End If
        End If
    End Function

    ''' <summary>
    ''' Copies the application's extra files into the destination application's folder. Files in
    ''' ignoreList are skipped, and so are files already in place. Copies use the retry prompt.
    ''' </summary>
    Private Sub MigrateApplicationExtraFiles(ByVal model As ApplicationSchemaModel, ByVal destinationApplication As String,
                                             ByVal overwrite As Boolean)
        Using New ExecutionTimer(_TimingLogger, "MigrateApplicationExtraFiles")
            Dim fileNamesKvp = GetFileNamesForModel(model.GetApplicationFileName())
            Dim fileNames = New List(Of String)

            Dim ignoreList = New String() {
                ApplicationSchemaFilename,
                ApplicationFilenameWindow,
                TransactionLogFilename,
                StatisticsLogFilename,
                ViewsFilename,
                PartsInformationFilename,
                LimitsFilename,
                LimitsTableFilename}

            ' Only entries keyed "QWD" are copied by the first loop.
            fileNames.AddRange(fileNamesKvp.Where(Function(kvp) kvp.Key = "QWD").Select(Function(kvp) kvp.Value))

            Dim folder As String = Path.GetDirectoryName(destinationApplication)
            ' Makes bare destination names resolve, via AbsolutePath, into the destination folder,
            ' or the current one when the folder is empty.
            Directory.SetCurrentDirectory(If(String.IsNullOrEmpty(folder), Directory.GetCurrentDirectory(), folder))

            For Each sourceFilename In fileNames
                Dim destinationFilename = Path.GetFileName(sourceFilename)
                If ignoreList.Contains(destinationFilename) Then Continue For
                ' Saved into the source's own folder, the file is already in place.
                If String.Equals(Path.GetFullPath(sourceFilename), AbsolutePath(destinationFilename), StringComparison.OrdinalIgnoreCase) Then Continue For

                CopyReplace(sourceFilename, AbsolutePath(destinationFilename), overwrite, True)
            Next ' fileName

            ' Files that where defined for this application but are not in the app schema yet.
            Dim srcNames = fileNamesKvp.Select(Function(kvp) kvp.Value).ToArray()
            For Each fileTuple In fileNamesKvp.Where(Function(e) Not srcNames.Contains(e.Value))
                Dim filename = fileTuple.Key
                If Not ignoreList.Contains(filename) Then
                    Dim srcFile = fileTuple.Value
                    CopyReplace(srcFile, AbsolutePath(filename), overwrite, True)
                End If
            Next ' fileTuple
        End Using
    End Sub

    ''' <summary>
    ''' Raises versions below 6 to 6 before increasing the minor part, so 5.2 gives 6.0001 and
    ''' 6.0005 gives 6.0006.
    ''' </summary>
    Private Function GetUpdatedVersion(ByVal filename As String, ByVal oldVersion As Double) As Double
        If oldVersion < 6 Then
            oldVersion = 6
        End If
        Return IncreaseMinor(oldVersion)
    End Function

    ''' <summary>
    ''' Adds 0.0001 unless the fractional part equals exactly 0.9999, in which case the whole part
    ''' is returned.
    ''' </summary>
    Private Function IncreaseMinor(ByVal version As Double) As Double
        Dim minor As Double = version - Math.Truncate(version)
        If minor = 0.9999 Then
            minor = Math.Truncate(version)
        Else
            minor = version + 0.0001
        End If
        Return minor
    End Function

    ''' <summary>
    ''' Ordinal, case-insensitive comparison. Two Nothing values are equal.
    ''' </summary>
    Public Function StringCompare(ByVal a As String, b As String) As Boolean
        Return [String].Equals(a, b, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Compares parsed flag and value, not the raw text. So "" and "B" are equal (both B, 0), and
    ''' "Bxyz" equals "B" because only the first character counts.
    ''' </summary>
    Public Function AreLimitsEqual(ByVal stringA As String,
                                   ByVal stringB As String) As Boolean

        Dim flagA As String = ""
        Dim valueA As Double
        Dim flagB As String = ""
        Dim valueB As Double

        ParseLimit(stringA, flagA, valueA)
        ParseLimit(stringB, flagB, valueB)

        If (StringCompare(flagA, flagB)) AndAlso (valueA = valueB) Then

            Return True
        Else

            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads one unit per non-blank line, split at the first comma, so the value may itself contain
    ''' commas. Lines without a comma are skipped. UnitIDs run from 0 over the kept lines, and a
    ''' missing file gives an empty collection.
    ''' </summary>
    Public Overrides Function LoadUnits(ByVal source As String) As ICollection(Of UnitModel)

        Dim items As Collection(Of UnitModel) = New Collection(Of UnitModel)
        Dim buffer As String = ""
        Dim strDescription As String = ""
        Dim strValue As String = ""
        Dim commaIndex As Integer = -1
        Dim unitID As Integer = -1

        If File.Exists(source) = True Then
            Try

                Using fileStream As FileStream = New FileStream(source, FileMode.Open, FileAccess.Read, FileShare.Read)

                    Using reader As StreamReader = New StreamReader(fileStream, System.Text.Encoding.Default)

                        Do While Not reader.EndOfStream

                            buffer = reader.ReadLine()

                            If Not String.IsNullOrWhiteSpace(buffer) Then

                                commaIndex = buffer.IndexOf(",")

                                If commaIndex <> -1 Then

                                    unitID += 1
                                    strDescription = buffer.Substring(0, commaIndex)
                                    strValue = buffer.Substring(commaIndex + 1)
                                    items.Add(New UnitModel With {.UnitID = unitID, .Description = strDescription,
                                                                  .Value = strValue})

                                End If
                            End If
                        Loop
                    End Using
                End Using
            Catch exc As Exception
                Throw exc
            End Try
        End If
        Return items

    End Function
    ''' <summary>
    ''' Writes "description,value" per unit, the form LoadUnits reads. UnitID is not stored, so a
    ''' reload renumbers units by their order. The file is truncated and held exclusively while
    ''' writing.
    ''' </summary>
    Public Overrides Sub SaveUnits(ByVal destination As String, ByVal models As ICollection(Of UnitModel))
        Dim formatString As String = "{0},{1}"

        Try
            Using fileStream As FileStream = New FileStream(destination, FileMode.Create, FileAccess.Write, FileShare.None)
                Using writer As StreamWriter = New StreamWriter(fileStream, System.Text.Encoding.Default)
                    For Each unitModel As UnitModel In models
                        writer.WriteLine(formatString, unitModel.Description, unitModel.Value)
                    Next
                End Using
            End Using
        Catch exc As Exception
            Throw exc
        End Try
    End Sub

End Class
