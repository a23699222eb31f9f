' Provides the schema and data save paths of a file-based application store, built on the
' QWaccess60 connection and QWtool60 file and log objects. Writes go first to a fresh folder under
' the system temp path, which GetTempPath makes for each call. The resulting files are then copied
' over the destination by extension key from GetFileNamesForModel, and CleanupTempFolder deletes
' that folder afterwards. SaveData rebuilds data and QuickJump index files,
' SaveApplicationSchemaInternal writes the schema file, and SaveViews rebuilds stored-query files
' whose output fields no longer match. Message, change and notification helpers record each save
' for users and other workstations.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.IO

Imports QW.Logging
Imports CsvHelper

Imports Lorvilor.QualityWindow.Models
Imports Lorvilor.QualityWindow.Models.Constants
Imports System.Globalization

Partial Public Class LegacyDataProvider
    Inherits DataProvider

#Region "Schema"

    ''' <summary>
    ''' Rewrites the application's data in a temp folder by running SaveData with the existing
    ''' schema file as source and the temp schema path as destination. It then copies the data,
    ''' index and QWA files back over the originals, so the schema file itself is left in place.
    ''' </summary>
    Public Overrides Sub TruncateApplication(source As Object, view As Object)
        Dim tmpModel As ApplicationSchemaModel
        Dim srcFile = ""
        If (source Is Nothing) Then
            Throw New ArgumentNullException("source")
        End If
        '
        If (TypeOf (source) Is String) Then
            ' Only a string source gives a file name for the log lines; any other non-null source
            ' is still passed on but logs an empty name.
            srcFile = source.ToString
        End If
        _Logger.LogInfo("[{name}] {srcFile} - Start", "TruncateApplication", srcFile)
        '
        tmpModel = LoadApplicationSchema(source)
        '
        Dim destFileNames = GetFileNamesForModel(tmpModel.FileName)
        ' Reused so the closing log line names the resolved schema file rather than the raw
        ' source.
        srcFile = destFileNames("QWT")
        ' GetTempPath makes a new unique folder on each call, so this run's intermediate files are
        ' isolated from any other save.
        Dim tmpFile = GetTempPath(Path.GetFileName(destFileNames("QWT")))
        Dim tmpFileNames = GetFileNamesForModel(tmpFile)

        ' SaveData sets the connection's FilePathOverride to the temp folder, which is why the
        ' rebuilt QWD, QWI and QWA files are found there by the copies below.
        SaveData(tmpModel, destFileNames("QWT"), tmpFileNames("QWT"), view, Nothing)
        CopyReplace(tmpFileNames("QWD"), destFileNames("QWD"), True, False)
        CopyReplace(tmpFileNames("QWI"), destFileNames("QWI"), True, False)
        CopyReplace(tmpFileNames("QWA"), destFileNames("QWA"), True, False)
        '
        Directory.SetCurrentDirectory(ModelUtils.GetDirectoryNameOrRoot(tmpModel.FileName))
        '
        CleanupTempFolder(ModelUtils.GetDirectoryNameOrRoot(tmpFile))
        ' Reached only when every step succeeds; an exception from any copy skips both the
        ' directory change and the temp cleanup.
        _Logger.LogDebug("[{name}] {srcFile} - End", "TruncateApplication", srcFile)
    End Sub

    ' RepairApplication is built from LegacyDataProvider.7.vb (the full record-by-record repair); this copy stays out.
#If False Then
    ''' <summary>
    ''' Records are recoded through RepairModule with a destination that starts as Nothing, all
    ''' under an execution timer.
    ''' </summary>
    Public Overrides Sub RepairApplication(source As Object)
        Call New ExecutionTimer(_TimingLogger, "RepairApplication").[Using](
            Sub(timer)
                Dim srcFile = ""
                Dim destination As Object = Nothing
                If (source Is Nothing) Then
                    Throw New ArgumentNullException("source")
                End If
                If (TypeOf (source) Is String) Then
                    srcFile = source.ToString
                End If
                _Logger.LogInfo("[{name}] {srcFile} - Start", "RepairApplication", srcFile)
                Dim repairLib = New RepairModule
                repairLib.RecodeApp(source, destination)
                _Logger.LogDebug("[{name}] {srcFile} - End", "RepairApplication", srcFile)
            End Sub)
    End Sub
#End If


    ''' <summary>
    ''' Returns the schema built by LoadApplicationSchemaInternal, timed and logged; a null source
    ''' throws before anything is read.
    ''' </summary>
    Public Overrides Function LoadApplicationSchema(source As Object) As ApplicationSchemaModel
        Return New ExecutionTimer(_TimingLogger, "LoadApplicationSchema").[Using](
            Function(timer)
                Dim result As ApplicationSchemaModel
                Dim srcFile = ""
                If (source Is Nothing) Then
                    Throw New ArgumentNullException("source")
                End If
                '
                If (TypeOf (source) Is String) Then
                    srcFile = source.ToString
                End If
                _Logger.LogInfo("[{name}] {srcFile} - Start", "LoadApplicationSchema", srcFile)
                '
                result = LoadApplicationSchemaInternal(source)
                '
                _Logger.LogDebug("[{name}] {srcFile} - End", "LoadApplicationSchema", srcFile)
                Return result
            End Function)
    End Function

    ' LoadApplication is built from LegacyDataProvider.8.vb (the fuller copy: it checks that the file exists); this copy stays out.
#If False Then
    ''' <summary>
    ''' Forwards to the five-argument overload with every load option set to True.
    ''' </summary>
    Public Overrides Function LoadApplication(source As Object) As ApplicationSchemaModel
        Return New ExecutionTimer(_TimingLogger, "LoadApplication").[Using](
            Function(timer)
                Dim result As ApplicationSchemaModel
                Dim srcFile = ""
                If (source Is Nothing) Then
                    Throw New ArgumentNullException("source")
                End If
                '
                If (TypeOf (source) Is String) Then
                    srcFile = source.ToString
                End If
                _Logger.LogInfo("[{name}] {srcFile} - Start", "LoadApplication", srcFile)
                result = LoadApplication(source, True, True, True, True)
                _Logger.LogDebug("[{name}] {srcFile} - End", "LoadApplication", srcFile)
                Return result
            End Function)
    End Function
#End If


    ''' <summary>
    ''' Writes the schema back to its own file name, checking the token once before the write and
    ''' again inside the field loops.
    ''' </summary>
    Public Overrides Sub SaveApplicationSchema(model As ApplicationSchemaModel, Optional token As Threading.CancellationToken = Nothing)
        Call New ExecutionTimer(_TimingLogger, "SaveApplicationSchema").[Using](
            Sub(timer)
                _Logger.LogInfo("[{name}] {srcFile} - Start", "SaveApplicationSchema", model.FileName)
                token.ThrowIfCancellationRequested()
                SaveApplicationSchemaInternal(model, model.FileName, token)
                _Logger.LogDebug("[{name}] {srcFile} - End", "SaveApplicationSchema", model.FileName)
            End Sub)
    End Sub

    ''' <summary>
    ''' The schema is first written to a temp copy under the destination's file name. The schema,
    ''' view, per-query, script, log and message files are then copied over the destination set,
    ''' followed by a change-log entry recording the old and new schema names.
    ''' </summary>
    Public Overrides Sub SaveApplicationSchemaAs(model As ApplicationSchemaModel, destination As Object, Optional token As Threading.CancellationToken = Nothing)
        _Logger.LogInfo("[{name}], Start", "SaveApplicationSchemaAs")
        Dim srcFileNames = GetFileNamesForModel(model.FileName)
        Dim destFileNames = GetFileNamesForModel(destination.ToString)
        Dim srcFile = srcFileNames("QWT")
        Dim destFile = destFileNames("QWT")
        ' The temp file keeps the destination's name so every extension key resolved from it pairs
        ' one-to-one with the destination keys.
        Dim tmpFile = GetTempPath(Path.GetFileName(destFileNames("QWT")))

        Try
            token.ThrowIfCancellationRequested()

            SaveApplicationSchemaInternal(model, tmpFile, token)

        Catch ex As Exception
            ' On failure the temp folder is removed before rethrowing, and the model's
            ' ApplicationID is left untouched.
            LogException(ex)
            CleanupTempFolder(ModelUtils.GetDirectoryNameOrRoot(tmpFile))
            Throw ex
        End Try

        model.ApplicationID = 1

        ' Re-resolved from the temp file so each key now points at the freshly written copy rather
        ' than the original source.
        srcFileNames = GetFileNamesForModel(tmpFile)
        destFileNames = GetFileNamesForModel(destination.ToString)

        token.ThrowIfCancellationRequested()
        CopyReplace(srcFileNames("QWT"), destFileNames("QWT"), True, False)
        CopyReplace(srcFileNames("QVM"), destFileNames("QVM"), True, False)

        ' Each stored query has its own file keyed "V" plus its ID; for example, query 12 copies
        ' the "V12" entry.
        For Each storedQuery In model.StoredQueries
            token.ThrowIfCancellationRequested()
            CopyReplace(srcFileNames("V" & storedQuery.ID.ToString), destFileNames("V" & storedQuery.ID.ToString), True, False)
        Next
        CopyReplace(srcFileNames("QWX"), destFileNames("QWX"), True, False)
        CopyReplace(srcFileNames("QWL"), destFileNames("QWL"), True, False)
        CopyReplace(srcFileNames("QWM"), destFileNames("QWM"), True, False)
        CopyReplace(srcFileNames("LOG"), destFileNames("LOG"), True, False)
        CopyReplace(srcFileNames("QWN"), destFileNames("QWN"), True, False)
        ' The notification marker uses the destination's QWM.TMP entry, so workstations watching
        ' the new location see the change.
        NotifyWorkstationsOfChanges(destFileNames("QWM.TMP"))

        MigrateApplicationExtraFiles(model, destFileNames("QWT"), False)
        ' Logged against the destination schema, with the original and destination schema file
        ' names as old and new values.
        WriteChangeLogOperation(model, destFileNames("QWT"), "SAVE AS", "SCHEMA", "FILENAME", srcFile, destFile)

        ' model.FileName is not reassigned in this method, so the current directory returns to the
        ' source schema's folder, not the destination's.
        Directory.SetCurrentDirectory(ModelUtils.GetDirectoryNameOrRoot(model.FileName))

        CleanupTempFolder(ModelUtils.GetDirectoryNameOrRoot(tmpFile))

        _Logger.LogDebug("[{name}], End", "SaveApplicationSchemaAs")
    End Sub

    ''' <summary>
    ''' Copies every application-level value and field definition from the model onto a connection.
    ''' It then either updates an existing file in place or creates a new one at destFileName, and
    ''' afterwards writes the application options beside it.
    ''' </summary>
    Private Sub SaveApplicationSchemaInternal(model As ApplicationSchemaModel, destFileName As String, Optional token As Threading.CancellationToken = Nothing)
        Dim destFileExists = File.Exists(destFileName)
        Dim connection As QWaccess60.Connection = Nothing
        Dim field As QWaccess60.Field
        connection = New QWaccess60.Connection()
        'make sure that the FilePath is relative to the file
        connection.FilePathOverride = ModelUtils.GetDirectoryNameOrRoot(model.FileName)
        Try
            token.ThrowIfCancellationRequested()

            ' An existing file is opened for update before any property is set; a new file is only
            ' opened, in create mode, after all properties and fields are filled in.
            If destFileExists Then
                connection.OpenMode = QWaccess60.OpenModes.FileUpdate
                connection.OpenFile(destFileName)
            End If
            'Load the Application Level 
            connection.Annotate1 = model.Annotate1
            ' Option Strict Off lets the model's values be assigned to the connection's properties
            ' with implicit late-bound conversions.
            connection.Annotate2 = model.Annotate2
            connection.AttrDowntime = model.AttrDowntime
            connection.AttrWeight = model.AttrWeight
            connection.AttrWeightDesc = model.AttrWeightDesc
            connection.AttrUnits = model.AttrUnits
            connection.AttrUnitsDesc = model.AttrUnitsDesc
            connection.AttrFreqDesc = model.AttrFreqDesc
            connection.AttrInterval = model.AttrInterval
            connection.AttrIntervalDesc = model.AttrIntervalDesc
            connection.AttrIntervalTime = model.AttrIntervalTime
            connection.AttrNormal = model.AttrNormal
            connection.AttrNormalDesc = model.AttrNormalDesc
            connection.Xaxis = model.XAxis
            connection.autoNumber = model.AutoNumber
            connection.SQL = model.CommandText
            connection.Connection = model.ConnectionString
            connection.DBType = model.DatabaseType
            connection.HelpFile = ModelUtils.PathRelative(model.FileName, model.HelpFile)
            connection.History = model.History
            connection.LimitMax = model.LimitMax
            connection.LimitMin = model.LimitMin
            connection.LimitPercent = model.LimitPercent
            connection.LockVar = model.LockVar
            connection.LogFile = ModelUtils.PathRelative(model.FileName, model.TransactionLogFile)
            connection.PostProcess = model.PostProcess
            connection.PreProcess = model.PreProcess
            connection.SecVariable = model.SecurityField
            '
            'security level needs to have its own popup to edit the flags
            '
            connection.SecLevel = TypeDescriptor.GetConverter(GetType(SecurityLevelFlags)).ConvertTo(model.SecurityLevel, GetType(String))
            connection.Title = model.Title

            ' The stored version comes from GetUpdatedVersion given the target file and the
            ' model's version, not from the model's version alone.
            connection.Version = GetUpdatedVersion(destFileName, model.Version)
            connection.Screens = model.Screens
            connection.ShowMessageLog = model.ShowMessageLog
            connection.LastEditUser = model.UserName

            ' Fields are cleared and re-added in model order, so a field removed from the model
            ' disappears from the file and the order in the file follows model.Fields.
            connection.Fields.Clear()
            For Each f In model.Fields
                token.ThrowIfCancellationRequested()
                field = connection.Fields.Add(f.Name, ConvertFieldType(f.Type), f.Length, f.Decimals)
                field.DisplayLength = f.DisplayLength
                field.HelpFile = ModelUtils.PathRelative(model.FileName, f.HelpFile)
                field.InputFile = ModelUtils.PathRelative(model.FileName, f.InputFile)
                field.OutputFile = ModelUtils.PathRelative(model.FileName, f.OutputFile)
                field.Sample = f.Sample
                field.Units = f.Units
                ' IIf yields an Object, accepted here under Option Strict Off; the file stores "T"
                ' or "F".
                field.UpperCase = IIf(f.UpperCase, "T", "F")
                field.VariableNo = f.VariableNumber
                field.AvgCount = f.AverageCount
                field.Calculation = f.Calculation
                field.Range = f.RangeField
                field.Decimals = f.Decimals
                field.LimitMethod = f.LimitMethod
                field.Maximum = f.MaximumValue
                field.Minimum = f.MinimumValue
                field.TargetMethod = f.TargetMethod
                field.Relation = f.Relation
                field.ReportType = ConvertReportType(f.ReportType)
                field.Rules = f.Rules
                field.CompData = f.CompanionDataField
                field.Popup = ModelUtils.PathRelative(model.FileName, f.PopupFile)
                field.KeyID = f.KeyID
                field.Lookup = f.LookupField
                field.FormatString = f.FormatString
                ' The first true case wins: a field that is both Required and Protected is stored
                ' as "Y", and "P" is only stored for protected fields that are not required.
                Select Case True
                    Case f.Required
                        field.Required = "Y"
                    Case f.Protected
                        field.Required = "P"
                    Case Else
                        field.Required = "N"
                End Select
                ' Each of the seven limits, from USL down to LSL, is passed to ParseLimit with the
                ' field's own flag and value for that limit.
                ParseLimit(f.USL, field.USLflag, field.USL)
                ParseLimit(f.UCL, field.UCLflag, field.UCL)
                ParseLimit(f.UWL, field.UWLflag, field.UWL)
                ParseLimit(f.TGT, field.TGTflag, field.TGT)
                ParseLimit(f.LWL, field.LWLflag, field.LWL)
                ParseLimit(f.LCL, field.LCLflag, field.LCL)
                ParseLimit(f.LSL, field.LSLflag, field.LSL)

                'working on properties
                field.Properties.Clear()
                For Each vProperty In f.Properties
                    token.ThrowIfCancellationRequested()
                    field.Properties.Add(vProperty.Key, vProperty.Value)
                Next
            Next

            If destFileExists Then
                ' An existing file gets its schema rewritten by UpdateQWT; otherwise opening in
                ' FileCreate mode writes the new file from the properties already set.
                connection.UpdateQWT()
            Else
                connection.OpenMode = QWaccess60.OpenModes.FileCreate
                connection.OpenFile(destFileName)
            End If

        Catch ex As Exception
            LogException(ex)
            Throw
        Finally
            Try
                ' Runs whether the save succeeded or threw, so the options file beside
                ' destFileName is written in both cases; errors here are only logged so the
                ' original exception still propagates.
                connection.CloseFile()
                Dim appOptionsWriter = PELTENOR.Core.Configuration.Options.ApplicationOptions.Create(destFileName)
                appOptionsWriter.CellEditMode = model.CellEditMode
                appOptionsWriter.RecalculateAlarmsOnEdit = model.RecalculateAlarmsOnEdit
                appOptionsWriter.RecordIdentifierVariable = model.RecordIdentifierVariable
                appOptionsWriter.Save()
            Catch ex As Exception
                LogException(ex)
            End Try
            ' The COM connection is released last, after the options are written, on every path.
            ModelUtils.SafeReleaseComObject(connection, "Connection")
        End Try
    End Sub

#End Region

    Public Overrides Sub SaveApplication(model As ApplicationSchemaModel, Optional token As Threading.CancellationToken = Nothing)
        Call New ExecutionTimer(_TimingLogger, "SaveApplication").[Using](
            Sub(timer)
                ' The model and token are passed to SaveApplicationAsInternal under a timer; no
                ' other work happens here.
                SaveApplicationAsInternal(model, token)
            End Sub)
    End Sub

    ' SaveApplicationInternal is built from LegacyDataProvider.9.vb (the fuller copy, with data migration); this copy stays out.
#If False Then
    Private Sub SaveApplicationInternal(model As ApplicationSchemaModel,
                                        sourceFileName As String,
                                        destFileName As String,
                                        Optional saveViewsFlag As Boolean = True,
                                        Optional saveLogsFlag As Boolean = True,
                                        Optional saveScriptFlag As Boolean = True,
                                        Optional saveDataFlag As Boolean = True,
                                        Optional token As Threading.CancellationToken = Nothing)
        Call New ExecutionTimer(_TimingLogger, "SaveApplicationInternal").[Using](
            Sub(timer)
                token.ThrowIfCancellationRequested()

                ' Data is rebuilt before any logs or scripts, so later steps find the rewritten
                ' data files.
                SaveData(model, sourceFileName, destFileName, Nothing, token)

                Dim destFileNames = GetFileNamesForModel(destFileName)
                Dim tmpFileNames = GetFileNamesForModel(sourceFileName)

                token.ThrowIfCancellationRequested()

                If saveLogsFlag Then
                    Dim messageLogWriter = New QWtool60.MessageLogWriter()
                    Try
                        OpenMessageLogFile(destFileNames("QWT"), messageLogWriter)
                        WriteMessageLogHeader(messageLogWriter, model, destFileNames("QWT"), GetCurrentUserForLogs(model))
                    Finally
                        If (messageLogWriter IsNot Nothing) Then
                            messageLogWriter.CloseLog()
                        End If
                    End Try
                End If

                If saveScriptFlag Then

                    token.ThrowIfCancellationRequested()

                    CopyReplace(tmpFileNames("QWX"), destFileNames("QWX"), True, saveScriptFlag)

                    Dim scriptFileNames As String()
                    ' Collects every .QWS script beneath the current directory, including
                    ' subfolders.
                    scriptFileNames = System.IO.Directory.GetFiles(".", "*.QWS", SearchOption.AllDirectories)

                    CopyReplace(tmpFileNames("QWX"), destFileNames("QWX"))

                    For Each STR_sourcefilename In scriptFileNames

                        token.ThrowIfCancellationRequested()

                        Dim STR_destFILEname As String
                        ' The search starts at index 2 to step past the leading ".\": for
                        ' ".\sub\a.QWS" the separator found is at 5, giving ".\a.QWS". A file
                        ' directly in ".", such as ".\a.QWS", yields -1 and is skipped.
                        Dim separatorIndex = STR_sourcefilename.IndexOf("\", 2)
                        If separatorIndex = -1 Then
                            Continue For
                        End If
                        STR_destFILEname = "." + STR_sourcefilename.Substring(separatorIndex)
                        CopyReplace(STR_sourcefilename, STR_destFILEname)
                    Next
                End If

                token.ThrowIfCancellationRequested()
            End Sub)
    End Sub
#End If

    ''' <summary>
    ''' Returns a path inside a brand-new folder named "QW_" plus a UUID v7 under the system temp
    ''' path; calling it twice for the same name gives two different folders.
    ''' </summary>
    Private Function GetTempPath(fileName As String) As String
        Dim basePath = System.IO.Path.Combine(System.IO.Path.GetTempPath, "QW_" & PELTENOR.Shared.Uuid.NewUuidV7().ToString)
        If Not Directory.Exists(basePath) Then
            Directory.CreateDirectory(basePath)
        End If
        Return System.IO.Path.Combine(basePath, fileName)
    End Function

    ''' <summary>
    ''' Deletes the whole folder given; a blank or missing folder is silently skipped, so callers
    ''' may pass the folder of a temp file that was never written.
    ''' </summary>
    Private Sub CleanupTempFolder(tempFolder As String)
        Call New ExecutionTimer(_TimingLogger, "CleanupTempFolder").[Using](
            Sub(timer)
                If Not String.IsNullOrWhiteSpace(tempFolder) Then
                    If Directory.Exists(tempFolder) Then
                        DeleteFolder(tempFolder)
                    End If
                End If
            End Sub)
    End Sub

    ' The fuller SaveApplicationAs (it copies the saved files to the destination) is built from LegacyDataProvider.10.vb; this copy stays out.
#If False Then
    ''' <summary>
    ''' Builds the application in a temp folder, optionally drops that folder when moving across
    ''' directories, and then cleans up.
    ''' </summary>
    Public Overrides Sub SaveApplicationAs(model As ApplicationSchemaModel, destination As Object, moveMode As Boolean, title As String,
                                           saveViews As Boolean, saveLogs As Boolean, saveScript As Boolean, saveData As Boolean, Optional token As Threading.CancellationToken = Nothing)
        Call New ExecutionTimer(_TimingLogger, "SaveApplicationAs").[Using](
            Sub(timer)
                Dim destFileNames = GetFileNamesForModel(destination.ToString)
                Dim tmpFile = GetTempPath(Path.GetFileName(destFileNames("QWT")))

                SaveApplicationInternal(model, model.FileName, tmpFile, saveViews, saveLogs, saveScript, saveData, token)

                destFileNames = GetFileNamesForModel(destination.ToString)

                If (moveMode) Then
                    If Path.GetDirectoryName(model.FileName) <> Path.GetDirectoryName(destFileNames("QWT")) Then
                        If Directory.Exists(tmpFile) Then
                            Directory.Delete(tmpFile, True)
                        End If
                    End If
                End If

                CleanupTempFolder(ModelUtils.GetDirectoryNameOrRoot(tmpFile))

            End Sub)
    End Sub
#End If


#Region "Data"

    ''' <summary>
    ''' Opens sourceFile and, if its schema fails validation, reopens it for update and lets
    ''' ValidateData preload the QuickJump index. It then walks the index so that every distinct
    ''' record has its index entry refreshed and is read once.
    ''' </summary>
    Private Sub SaveData(source As ApplicationSchemaModel, sourceFile As String, destinationFile As String, view As Object, Optional token As Threading.CancellationToken = Nothing)
        Call New ExecutionTimer(_TimingLogger, "SaveData").[Using](
            Sub(timer)
                Dim connection As QWaccess60.Connection
                Dim srcFileNames = GetFileNamesForModel(sourceFile)
                Dim currentProgress As Integer = 0

                token.ThrowIfCancellationRequested()

                ' Only fields flagged QuickJump take part in schema and index validation.
                Dim quickJumpVariables = source.Fields.Where(Function(f) f.QuickJump).Select(Function(v) v.Name).ToArray()

                connection = New QWaccess60.Connection
                Try
                    connection.Debug = True

                    ' Output files for this connection land beside destinationFile, which is how
                    ' TruncateApplication gets its rebuilt files in the temp folder.
                    connection.FilePathOverride = ModelUtils.GetDirectoryNameOrRoot(destinationFile)
                    ' An existing file is opened as a data file; a missing one is opened through
                    ' OpenFile instead.
                    If File.Exists(sourceFile) Then
                        connection.OpenDataFile(sourceFile)
                    Else
                        connection.OpenFile(sourceFile)
                    End If
                    '
                    'how to set a password
                    '
                    If (Not String.IsNullOrWhiteSpace(source.Password)) Then
                        connection.Password = source.Password
                    End If

                    token.ThrowIfCancellationRequested()

                    'Check for any schema inconsistencies and fix if possible
                    If Not ValidateSchema(connection, view, quickJumpVariables) Then
                        connection.CloseFile()

                        'openning the file one more time but this time in update mode
                        connection.OpenMode = QWaccess60.OpenModes.FileUpdate
                        connection.OpenFile(sourceFile)

                        'preload the index file with all the default values
                        currentProgress = ValidateData(connection, srcFileNames("QWI"), quickJumpVariables, view, token, currentProgress)
                    Else
                        'lets open the data file for direct query execution
                        connection.OpenMode = QWaccess60.OpenModes.FileQueryLoad Or QWaccess60.OpenModes.FileQueryExecute Or QWaccess60.OpenModes.FileUpdate
                        connection.OpenDataFile(sourceFile)
                    End If

                    token.ThrowIfCancellationRequested()
                    ' Whichever branch ran above, the data file is then reopened read-only before
                    ' the index is walked.
                    connection.OpenDataFileAsReadOnly()

                    'Open connection to the QuickJump Index file
                    Dim indexFile = QWtool60.Files.OpenFile(connection, "QWI")
                    Try
                        indexFile.LoadIndex()

                        Dim indexNumbers As New List(Of Integer)
                        indexFile.FirstRecord()
                        ' Record numbers are gathered in first-seen order without repeats; for
                        ' example, index entries for records 3, 3 and 7 give the list [3, 7].
                        For index = 0 To indexFile.RecordCount - 1

                            token.ThrowIfCancellationRequested()

                            ' Under Option Strict Off the field value is converted to Integer
                            ' implicitly, both for Contains and Add.
                            Dim recordID = indexFile.Field("Record#")
                            If Not indexNumbers.Contains(recordID) Then
                                indexNumbers.Add(recordID)
                            End If
                            indexFile.NextRecord()
                        Next index

                        token.ThrowIfCancellationRequested()

                        For Each recordID In indexNumbers
                            currentProgress += 1

                            token.ThrowIfCancellationRequested()

                            ' For each record, its QuickJump index entry is rewritten with
                            ' UpdateQWI before the record is fetched.
                            connection.RecordID = recordID
                            connection.UpdateQWI()
                            connection.GetRecord()
                        Next recordID
                    Finally
                        ' The index file is closed even when the token cancels mid-walk.
                        If Not indexFile Is Nothing Then
                            indexFile.Close()
                        End If
                    End Try

                Catch ex As Exception
                    LogException(ex)
                    Throw
                Finally
                    Try
                        '
                        'close file (even though we did not open the data portion of the file
                        '
                        connection.CloseFile()
                        '
                        ' reset the connection object
                        '
                        connection.OpenMode = 0
                        ' The connection is closed and reset before release; a failure here is
                        ' logged but does not hide an exception from the try block.
                        connection.Reset()
                    Catch ex As Exception
                        LogException(ex)
                    End Try
                    ModelUtils.SafeReleaseComObject(connection, "Connection")
                End Try
            End Sub)
    End Sub

#End Region


    ''' <summary>
    ''' First marks each stored query whose view in the destination schema no longer matches its
    ''' field list, then rebuilds the query files for the marked ones. Finally it copies the data
    ''' file of each update-only query to the destination folder.
    ''' </summary>
    Private Sub SaveViews(source As ApplicationSchemaModel, oldApp As ApplicationSchemaModel,
                          sourceFile As String, destinationFile As String, modify As Boolean)
        Call New ExecutionTimer(_TimingLogger, "SaveViews").[Using](
            Sub(timer)
                Dim connections = New Dictionary(Of String, QWaccess60.Connection)
                Dim destinationConnection As QWaccess60.Connection
                Dim tableView As QWtool60.View
                Dim tableField As QWtool60.Field

                ' Resolves one file name per stored query, keyed "V" plus the query ID.
                Dim destFileNames = GetFileNamesForFileType(destinationFile, ApplicationSchemaModel.StoredQuery)

                Dim affectedQueries = New List(Of Integer)
                Dim totalCount As Integer = 0

                destinationConnection = New QWaccess60.Connection
                Try
                    destinationConnection.FilePathOverride = ModelUtils.GetDirectoryNameOrRoot(destinationFile)
                    'Get the schema loaded
                    destinationConnection.OpenFile(destinationFile)
                    For Each sq In source.StoredQueries
                        'lets count the number of fields which have been changed
                        tableView = destinationConnection.GetView(sq.ID.ToString)
                        Try
                            If tableView IsNot Nothing Then
                                Dim fieldCount = 0
                                Dim recordSets = tableView.Recordsets
                                If (recordSets IsNot Nothing AndAlso recordSets.Count > 0) Then
                                    fieldCount = recordSets.Item(0).Fields.Count
                                End If
                                ' A count mismatch marks the query at once; for example, a view
                                ' with 5 output fields against a query with 4 is marked without
                                ' checking names.
                                If (fieldCount <> sq.Fields.Count) Then
                                    totalCount += 1
                                    affectedQueries.Add(sq.ID)

                                    Continue For
                                End If
                                ' With equal counts, the query is marked as soon as one of its
                                ' labels has no matching output field, and at most once because
                                ' the loop then exits.
                                For Each iField In sq.Fields
                                    tableField = Nothing
                                    tableField = tableView.GetOutputField(iField.LabelText)
                                    If (tableField Is Nothing) Then
                                        totalCount += 1
                                        affectedQueries.Add(sq.ID)

                                        Exit For
                                    End If
                                Next
                            End If
                        Finally
                            ' Released after every view, including ones that were skipped with
                            ' Continue For.
                            ModelUtils.SafeReleaseComObject(tableView, "tableView")
                        End Try
                    Next
                Finally
                    ' The destination schema is closed before any query file is rebuilt.
                    destinationConnection.CloseFile()
                    ModelUtils.SafeReleaseComObject(destinationConnection, "conD")
                End Try
                ' Made once, as each GetTempPath call makes a new empty folder: both loops below
                ' work in this one folder, so the update-only loop finds the V<ID>.QWD files there.
                Dim tmpFolder = ModelUtils.GetDirectoryNameOrRoot(GetTempPath(Path.GetFileName(destinationFile)))
                For Each sq In source.StoredQueries.Where(Function(x) affectedQueries.Contains(x.ID))
                    'creating temporary query files
                    Dim tmpFile = Path.Combine(tmpFolder, Path.GetFileName(destFileNames("V" & sq.ID.ToString)))

                    'Get the schema loaded of POST file
                    connections.Add("Post" & sq.ID.ToString, New QWaccess60.Connection)
                    With connections.Item("Post" & sq.ID.ToString)
                        .Debug = True
                        .FilePathOverride = ModelUtils.GetDirectoryNameOrRoot(tmpFile)
                        .OpenFile(Nothing)
                        ' The mode is set only after OpenFile(Nothing) has run, and the file is
                        ' then cleared with Delete.
                        .OpenMode = 1

                        .Delete()
                    End With


                    'Copy the querys query fields into STRUC, in case the query was deleted
                    'close post file and reopen
                    connections("Post" & sq.ID.ToString).CopyViewIntoStruc(sq.LabelText)
                    connections("Post" & sq.ID.ToString).FilePathOverride = ModelUtils.GetDirectoryNameOrRoot(destFileNames("V" & sq.ID.ToString))
                    'If this already exists...Will happen if the same file is used in two different apps
                    connections("Post" & sq.ID.ToString).SaveFiles("V" & sq.ID.ToString)
                    connections("Post" & sq.ID.ToString).CloseFile()
                    'STRUC query information has now been compiled, so reopen the file

                Next

                destinationConnection = New QWaccess60.Connection
                ' Runs for every update-only query, whether or not it was marked above.
                For Each sq In source.StoredQueries.Where(Function(x) x.UpdateOnly)
                    'creating temporary query files
                    Dim tmpFile = Path.Combine(tmpFolder, Path.GetFileName(destFileNames("V" & sq.ID.ToString)))

                    'update Only Query: Update Data dest with the QWD from the source
                    Dim vData = ModelUtils.GetDirectoryNameOrRoot(tmpFile) & "\V" & sq.ID.ToString & ".QWD"

                    connections.Add("UpdateOnly" & sq.ID.ToString, New QWaccess60.Connection)
                    With connections.Item("UpdateOnly" & sq.ID.ToString)
                        .Debug = True
                        .FilePathOverride = ModelUtils.GetDirectoryNameOrRoot(tmpFile)
                        .OpenFile(Nothing)

                        ' With modify False, File.Copy throws if the destination data file already
                        ' exists; with True it overwrites. A missing source file also throws.
                        File.Copy(vData, ModelUtils.GetDirectoryNameOrRoot(destFileNames("V" & sq.ID.ToString)) & "\V" & sq.ID.ToString & ".QWD", modify)

                        .Delete()
                        .CloseFile()

                    End With


                    ' The temp copy of the query data is deleted once it has been copied.
                    File.Delete(ModelUtils.GetDirectoryNameOrRoot(tmpFile) & "\V" & sq.ID.ToString & ".QWD")

                    ' When no query needed rebuilding, OpenAppend is set on the destination
                    ' connection.
                    If (totalCount = 0) Then
                        destinationConnection.OpenAppend = True
                    End If

                Next
                ' Removes the shared temp folder once every query has been handled.
                CleanupTempFolder(tmpFolder)
            End Sub)
    End Sub

#Region "Model Remapping"

    ''' <summary>
    ''' Translates rule letters through names: each character is looked up in oldRules to get a
    ''' name, and that name's index in newRules becomes a new letter counted from "A". For example,
    ''' rules "AC" with oldRules {A: "X", C: "Z"} and newRules ["Z", "X"] yields "BA". Letters with
    ''' no old entry, or whose name is not in newRules, are dropped; blank rules give Nothing.
    ''' </summary>
    Private Function RemapRules(oldRules As Dictionary(Of String, String), newRules As List(Of String), rules As String) As String
        Dim result As String
        Dim value As String
        If String.IsNullOrWhiteSpace(rules) Then
            result = Nothing
        Else
            result = ""
            For Each c In rules.ToCharArray
                If oldRules.ContainsKey(CStr(c)) Then
                    value = oldRules(CStr(c))
                    Dim index = newRules.IndexOf(value)
                    If index <> -1 Then
                        'if this (this variable) was defined in our rule model then
                        'let's use rule char based on its index
                        result &= ChrW(Asc("A") + index)
                    End If
                End If
            Next
            result = result
        End If
        Return result
    End Function

#End Region

    ''' <summary>
    ''' Prefers the user name stored on the model and falls back to the Windows account name when it
    ''' is null or empty.
    ''' </summary>
    Private Function GetCurrentUserForLogs(model As ApplicationSchemaModel) As String
        Dim currentUser = model.UserName
        My.User.InitializeWithWindowsUser()
        If (String.IsNullOrEmpty(currentUser)) Then
            currentUser = Environment.UserName
        End If
        Return currentUser
    End Function

    ''' <summary>
    ''' Writes one header line naming the application, its version to four decimals, the admin
    ''' executable's file version, machine and user, and the invariant-culture date and time.
    ''' </summary>
    Private Sub WriteMessageLogHeader(messageLogWriter As QWtool60.MessageLogWriter, model As ApplicationSchemaModel, dstFile As String, currentUser As String)
        Dim computerName = ""
        ' Used when QW6.EXE is absent from the application folder.
        Dim qw6Version As String = "<QW6.EXE NOT FOUND>"
        Dim qw6Path = Path.Combine(My.Application.Info.DirectoryPath, "QW6.EXE")
        Dim dateString As String
        Dim timeString As String
        If (File.Exists(qw6Path)) Then
            qw6Version = FileVersionInfo.GetVersionInfo(qw6Path).FileVersion
        End If
        dateString = Date.Now.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        timeString = Date.Now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)
        computerName = Environment.MachineName
        messageLogWriter.WriteMessageHeader(String.Format("[NOVIEW]Changes to '{0}' version '{1:0.0000}' with QW Admin '{2}'", model.Title, model.Version, qw6Version), String.Format("'{0}\{1}'", computerName, currentUser), dateString, timeString)
    End Sub

    ''' <summary>
    ''' Keeps a marker file in step with the global notify option: it creates an empty one when the
    ''' option is on and deletes any existing one when it is off. Errors are logged and never
    ''' thrown.
    ''' </summary>
    Private Sub NotifyWorkstationsOfChanges(dstFile As String)
        Try
            If (Not PELTENOR.Core.Configuration.Options.GlobalOptions.Create.NotifyWorkstationWhenSchemaChanges) Then
                If (File.Exists(dstFile)) Then
                    File.Delete(dstFile)
                End If
            Else
                '
                'drop an empty file to notify other workstations that they need to relaod new application schema
                '
                If (Not File.Exists(dstFile)) Then
                    ' The stream is disposed at once, leaving a zero-length file whose presence is
                    ' the signal.
                    Using File.Create(dstFile)
                        'nothing to do here
                    End Using
                End If
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Appends the differences from CompareModel to the change log beside destFileName; nothing is
    ''' opened when there are no differences.
    ''' </summary>
    Private Sub WriteChangeLog(oldModel As ApplicationSchemaModel, newModel As ApplicationSchemaModel, destFileName As String)
        Call New ExecutionTimer(_TimingLogger, "WriteChangeLog").[Using](
            Sub(timer)
                Dim changes As List(Of Dictionary(Of String, String))
                Dim changeLogWriter As QWtool60.ChangeLogWriter

                'compare models to see if they have changed
                changes = CompareModel(oldModel, newModel)


                If (changes.Any()) Then
                    'need to open change log
                    'open log file

                    changeLogWriter = New QWtool60.ChangeLogWriter
                    Try
                        OpenChangeLogFile(destFileName, changeLogWriter)
                        changeLogWriter.LogChange(changes)
                    Finally
                        ' The log is closed even when writing the changes fails.
                        changeLogWriter.CloseLog()
                    End Try
                End If
            End Sub)
    End Sub

    ''' <summary>
    ''' The message log sits beside the template file, with its extension changed to QWM.
    ''' </summary>
    Private Sub OpenMessageLogFile(templateFile As String, logWriter As QWtool60.MessageLogWriter)
        Dim logFile As String
        logFile = ModelUtils.ChangeQWExtension(templateFile, "QWM")
        logWriter.OpenLog(logFile)
    End Sub

    ''' <summary>
    ''' The change log sits beside the template file, with its extension changed to QWL.
    ''' </summary>
    Private Sub OpenChangeLogFile(templateFile As String, logWriter As QWtool60.ChangeLogWriter)
        Dim logFile As String
        logFile = ModelUtils.ChangeQWExtension(templateFile, "QWL")
        logWriter.OpenLog(logFile)
    End Sub

    ''' <summary>
    ''' Logs a single change built from the given object type, property name, and old and new
    ''' values, opening and closing the change log for just this entry.
    ''' </summary>
    Private Sub WriteChangeLogOperation(model As ApplicationSchemaModel, templateFile As String,
                                        operation As String, propertyType As String, propertyName As String,
                                        oldValue As String, newValue As String)
        Call New ExecutionTimer(_TimingLogger, "WriteChangeLogOperation").[Using](
            Sub(timer)
                Dim changes = New List(Of Dictionary(Of String, String))
                Dim change = New Dictionary(Of String, String)
                ' The OBJECT, PROPERTY, OLDVALUE and NEWVALUE keys carry the four values passed
                ' in, forming one change entry.
                change.Add("OBJECT", propertyType)
                change.Add("PROPERTY", propertyName)
                change.Add("OLDVALUE", oldValue)
                change.Add("NEWVALUE", newValue)
                changes.Add(change)
                Dim changeLogWriter = New QWtool60.ChangeLogWriter
                Try
                    OpenChangeLogFile(templateFile, changeLogWriter)
                    changeLogWriter.LogChange(changes)
                Finally
                    changeLogWriter.CloseLog()
                End Try
            End Sub)
    End Sub

End Class
