' Saves an edited application schema by first writing a complete new file set into a temporary
' location, then moving it over the application. SaveApplicationInternal compares the schema with
' the one loaded from the existing template and records whether the structure changed, whether
' properties changed and whether field rules changed. A structure change rebuilds the data record
' by record into the new layout, then deletes and repositions variables in the temporary template.
' Otherwise the existing files are copied across unchanged. Views, script and logs follow, each
' behind its own flag. SaveApplicationAsInternal runs all of this into a temporary folder, checks
' the new template, and copies every temporary file into the application's directory.
Imports System.Threading
Imports Lorvilor.QualityWindow.Models
Imports PELTENOR.Core
Imports PELTENOR.Core.Shared
Imports PELTENOR.Data
Imports PELTENOR.Data.Logs
Imports QW.Logging
Imports PELTENOR.Shared


Partial Public Class LegacyDataProvider
  Inherits DataProvider

#Region "Save"
  ''' <summary>
  ''' Writes the new template and its companion files to the file set named by tempPath, reading
  ''' existing files from appPath. Both are expanded by GetFileNamesForModel into dictionaries keyed
  ''' by tags such as "QWT", "QWD" and "QVM", so paths(tag) and tempPaths(tag) are the old and new
  ''' copies of the same file. The caller is expected to move the temporary set into place
  ''' afterwards. Cancellation is checked throughout, and any exception propagates to the caller.
  ''' </summary>
  Friend Sub SaveApplicationInternal(appSchema As ApplicationSchemaModel, appPath As String, tempPath As String,
                                     saveData As Boolean, saveViews As Boolean, saveScript As Boolean, saveLogs As Boolean,
                                     cancelToken As CancellationToken)

    cancelToken.ThrowIfCancellationRequested()

    Dim originalApp As ApplicationSchemaModel = Nothing
    Dim origField As FieldSchemaModel
    ' paths holds the files currently in use; tempPaths holds where the new versions are written.
    ' Every copy below goes from the first to the second.
    Dim paths As Dictionary(Of String, String) = GetFileNamesForModel(appPath)
    Dim tempPaths As Dictionary(Of String, String) = GetFileNamesForModel(tempPath)
    Dim adoSourceCon As QWaccess60.Connection
    Dim adoDestCon As QWaccess60.Connection

    Dim sourceFile As String = paths("QWT")
    Dim sourceDir As String = ModelUtils.GetDirectoryNameOrRoot(sourceFile)

    Dim appStructureChanged As Boolean = False
    Dim appPropertiesChanged As Boolean = False
    Dim fieldRulesChanged As Boolean = False
    ' writeData is true only when a template already exists, so a brand-new application has no
    ' data files to carry over.
    Dim writeData As Boolean = False
    Dim filesReplaced As Boolean = False

    cancelToken.ThrowIfCancellationRequested()

    If (IO.File.Exists(sourceFile)) Then

      ' The saved schema on disk is the baseline for change detection. When there is no template
      ' file, originalApp stays Nothing and all change flags stay False.
      originalApp = LoadApplicationSchema(sourceFile)
      writeData = True

      ' field count changed - rebuild app
      If originalApp.Fields.Count <> appSchema.Fields.Count Then
        appStructureChanged = True
        appPropertiesChanged = True
      Else

        ' Each field is classified against its original by FieldID. Changes to type, length or
        ' decimals alter both structure and properties. Calculation, popup file, companion field,
        ' key and lookup changes alter only structure. Name, limits, sample, required, protected
        ' and similar settings alter only properties.
        For Each f As FieldSchemaModel In appSchema.Fields

          cancelToken.ThrowIfCancellationRequested()

          If f.FieldID = -1 Then
            ' new field - rebuild app
            appStructureChanged = True
            appPropertiesChanged = True
            Exit For
          Else
            If f.FieldID <> f.VariableNumber Then
              ' fields where reordered - rebuild app
              appStructureChanged = True
              appPropertiesChanged = True
              Exit For
            Else
              ' FieldID is 1-based, so FieldID 1 maps to index 0 of the original field list.
              origField = originalApp.Fields(f.FieldID - 1)
            End If
          End If

          ' A name change alone does not force a data rebuild; it only marks the properties as
          ' changed.
          If Not StringCompare(origField.Name, f.Name) Then
            appPropertiesChanged = True
          End If
          If origField.Type <> f.Type Then
            appStructureChanged = True
            appPropertiesChanged = True
          End If
          If origField.Length <> f.Length Then
            appStructureChanged = True
            appPropertiesChanged = True
          End If
          If origField.Decimals <> f.Decimals Then
            appStructureChanged = True
            appPropertiesChanged = True
          End If
          If Not StringCompare(origField.Calculation, f.Calculation) Then
            appStructureChanged = True
          End If
          ' The popup file paths are compared with ComparePathFileName relative to the template's
          ' directory, not as raw strings.
          If Not ComparePathFileName(sourceDir, origField.PopupFile, f.PopupFile) Then
            appStructureChanged = True
          End If
          If origField.CompanionDataField <> f.CompanionDataField Then
            appStructureChanged = True
          End If
          If origField.KeyID <> f.KeyID Then
            appStructureChanged = True
          End If
          If origField.LookupField <> f.LookupField Then
            appStructureChanged = True
          End If
          If origField.Sample <> f.Sample Then
            appPropertiesChanged = True
          End If
          If origField.Required <> f.Required Then
            appPropertiesChanged = True
          End If
          If origField.Protected <> f.Protected Then
            appPropertiesChanged = True
          End If
          If origField.ReportType <> f.ReportType Then
            appPropertiesChanged = True
          End If
          If origField.LimitMethod <> f.LimitMethod Then
            appPropertiesChanged = True
          End If
          If origField.TargetMethod <> f.TargetMethod Then
            appPropertiesChanged = True
          End If
          If origField.MaximumValue <> f.MaximumValue Then
            appPropertiesChanged = True
          End If
          If Not AreLimitsEqual(origField.USL, f.USL) Then
            appPropertiesChanged = True
          End If
          If Not AreLimitsEqual(origField.UCL, f.UCL) Then
            appPropertiesChanged = True
          End If
          If Not AreLimitsEqual(origField.UWL, f.UWL) Then
            appPropertiesChanged = True
          End If
          If Not AreLimitsEqual(origField.TGT, f.TGT) Then
            appPropertiesChanged = True
          End If
          If Not AreLimitsEqual(origField.LWL, f.LWL) Then
            appPropertiesChanged = True
          End If
          If Not AreLimitsEqual(origField.LCL, f.LCL) Then
            appPropertiesChanged = True
          End If
          If Not AreLimitsEqual(origField.LSL, f.LSL) Then
            appPropertiesChanged = True
          End If
          If origField.MinimumValue <> f.MinimumValue Then
            appPropertiesChanged = True
          End If
          ' A rules change is tracked on its own as well, so that alarm triggers for deleted rules
          ' can be cleared later on the replaced files.
          If Not StringCompare(origField.Rules, f.Rules) Then
            appPropertiesChanged = True
            fieldRulesChanged = True
          End If
          If Not StringCompare(origField.Units, f.Units) Then
            appPropertiesChanged = True
          End If
          If Not StringCompare(origField.Category, f.Category) Then
            appPropertiesChanged = True
          End If
          If Not StringCompare(origField.CrossReference, f.CrossReference) Then
            appPropertiesChanged = True
          End If

          ' The scan ends once both flags are true, so fieldRulesChanged only reflects the fields
          ' checked up to this point.
          If appStructureChanged Then
            If appPropertiesChanged Then
              Exit For
            End If
          End If

        Next
      End If

    End If

    ' Before a rebuild, the QWD data file must not be held open elsewhere, because it is replaced
    ' rather than copied.
    If appStructureChanged Then
      cancelToken.ThrowIfCancellationRequested()

      ' Backup files will be copied, new files will be saved in QWT location.
      ' 1. Copy QWT file into the backup location 
      ' 2. Copy QWA & QWI file into the backup location
      ' 3. Open QWT file from the backup location
      ' 4. Delete, QWD, QWA & QWI files 
      EnsureFileIsNotInUse(paths("QWD"))
    End If

    ' The schema is written out unlocked.
    appSchema.IsLocked = False

    ' The connection built next runs in FileCreate mode against the template directory. File
    ' references such as the help and log files are stored relative to appSchema.FileName. The
    ' version comes from GetUpdatedVersion using the temporary path, and the security level is
    ' turned into a string through its TypeDescriptor converter.
    NotifyProgress("Writing Template Data...", 25)

    ' open a name Connection instance to write schema to the qwt file (short template data)
    adoSourceCon = New QWaccess60.Connection With {
      .FilePathOverride = sourceDir,
        .OpenMode = QWaccess60.OpenModes.FileCreate,
        .Annotate1 = CShort(appSchema.Annotate1),
        .Annotate2 = CShort(appSchema.Annotate2),
        .AttrDowntime = CShort(appSchema.AttrDowntime),
        .AttrWeight = CShort(appSchema.AttrWeight),
        .AttrWeightDesc = appSchema.AttrWeightDesc,
        .AttrUnits = CShort(appSchema.AttrUnits),
        .AttrUnitsDesc = appSchema.AttrUnitsDesc,
        .AttrFreqDesc = appSchema.AttrFreqDesc,
        .AttrInterval = appSchema.AttrInterval,
        .AttrIntervalDesc = appSchema.AttrIntervalDesc,
        .AttrIntervalTime = appSchema.AttrIntervalTime,
        .AttrNormal = CShort(appSchema.AttrNormal),
        .AttrNormalDesc = appSchema.AttrNormalDesc,
        .Xaxis = CShort(appSchema.XAxis),
        .autoNumber = CShort(appSchema.AutoNumber),
        .SQL = appSchema.CommandText,
        .Connection = appSchema.ConnectionString,
        .DBType = CType(appSchema.DatabaseType, QWaccess60.DBTypes),
        .HelpFile = ModelUtils.PathRelative(appSchema.FileName, appSchema.HelpFile),
        .History = CShort(appSchema.History),
        .LimitMax = appSchema.LimitMax,
        .LimitMin = appSchema.LimitMin,
        .LimitPercent = appSchema.LimitPercent,
        .LockVar = CShort(appSchema.LockVar),
        .LogFile = ModelUtils.PathRelative(appSchema.FileName, appSchema.TransactionLogFile),
        .PostProcess = appSchema.PostProcess,
        .PreProcess = appSchema.PreProcess,
        .SecVariable = CShort(appSchema.SecurityField),
        .SecLevel = System.ComponentModel.TypeDescriptor.GetConverter(appSchema.SecurityLevel).ConvertTo(appSchema.SecurityLevel, GetType(String)),
        .Title = appSchema.Title,
        .Version = GetUpdatedVersion(tempPath, appSchema.Version),
        .Screens = CInt(appSchema.Screens),
        .ShowMessageLog = appSchema.ShowMessageLog,
        .LastEditUser = appSchema.UserName
      }

    Try
    ' Fields are added to the new template in schema order, each with its converted type, length
    ' and decimals. The remaining attributes are then set on the returned field object.
    For Each v As FieldSchemaModel In appSchema.Fields
      Dim f As QWaccess60.Field

      cancelToken.ThrowIfCancellationRequested()

      f = adoSourceCon.Fields.Add(v.Name,
                                    ConvertFieldType(v.Type),
                                    v.Length,
                                    v.Decimals)

      f.DisplayLength = v.DisplayLength
      f.HelpFile = ModelUtils.PathRelative(appSchema.FileName, v.HelpFile)
      f.InputFile = ModelUtils.PathRelative(appSchema.FileName, v.InputFile)
      f.OutputFile = ModelUtils.PathRelative(appSchema.FileName, v.OutputFile)
      f.Sample = v.Sample
      f.Units = v.Units
      ' Boolean flags are stored as the characters "Y" or "N".
      f.UpperCase = IIf(v.UpperCase, "Y", "N")
      f.VariableNo = v.VariableNumber
      f.AvgCount = v.AverageCount
      f.Calculation = v.Calculation
      f.Range = v.RangeField
      f.Decimals = v.Decimals
      f.LimitMethod = v.LimitMethod
      f.Maximum = v.MaximumValue
      f.Minimum = v.MinimumValue
      f.TargetMethod = v.TargetMethod
      f.Relation = v.Relation
      f.ReportType = ConvertReportType(v.ReportType)
      f.Rules = v.Rules
      f.CompData = v.CompanionDataField
      f.Popup = ModelUtils.PathRelative(appSchema.FileName, v.PopupFile)
      f.KeyID = v.KeyID
      f.Lookup = v.LookupField
      ' Required and protected share one attribute. If a field is both, "Y" wins, so "P" is
      ' written only for fields that are protected but not required.
      If v.Required Then
        f.Required = "Y"
      ElseIf v.Protected Then
        f.Required = "P"
      Else
        f.Required = "N"
      End If

      ' Each limit is split by ParseLimit into a flag and a value on the template field.
      ParseLimit(v.USL, f.USLflag, f.USL)
      ParseLimit(v.UCL, f.UCLflag, f.UCL)
      ParseLimit(v.UWL, f.UWLflag, f.UWL)
      ParseLimit(v.TGT, f.TGTflag, f.TGT)
      ParseLimit(v.LWL, f.LWLflag, f.LWL)
      ParseLimit(v.LCL, f.LCLflag, f.LCL)
      ParseLimit(v.LSL, f.LSLflag, f.LSL)

      ' The field's property list is cleared first so that it holds exactly the schema's key/value
      ' pairs.
      f.Properties.Clear()
      For Each kvp As KeyValuePair(Of String, String) In v.Properties

        cancelToken.ThrowIfCancellationRequested()

        f.Properties.Add(kvp.Key, kvp.Value)
      Next

    Next

      ' write out new textual template data...
      adoSourceCon.OpenFile(tempPaths("QWT"))

      ' copy quality data file
      CopyFile(paths("QWSDB"), tempPaths("QWSDB"))

      ' save application options to QWD.DB
      With PELTENOR.Core.Configuration.Options.ApplicationOptions.Create(tempPaths("QWT"))
        ' These three options come from the schema and are saved against the temporary template
        ' path, so they are stored with the new file set.
        .CellEditMode = appSchema.CellEditMode
        .RecalculateAlarmsOnEdit = appSchema.RecalculateAlarmsOnEdit
        .RecordIdentifierVariable = appSchema.RecordIdentifierVariable
        .Save()
      End With

    Catch ex As Exception
      ' The error is logged and rethrown; the Finally block below still closes and releases the
      ' connection.
      LogException(ex)
      Throw
    Finally
      Try
        ' An error while closing is rethrown too, but the inner Finally still releases the COM
        ' object in every case.
        adoSourceCon.CloseFile()
      Catch ex As Exception
        LogException(ex)
        Throw
      Finally
        ModelUtils.SafeReleaseComObject(adoSourceCon, NameOf(QWaccess60.Connection))
      End Try
    End Try

    ' Data handling runs only when the caller asks for it. A structure change rebuilds the
    ' records; otherwise an existing application's files are copied unchanged.
    If saveData Then

      cancelToken.ThrowIfCancellationRequested()

      If appStructureChanged Then

        NotifyProgress("Modifying Data...", 50)

        ' The destination opens the freshly written temporary template in update mode, so records
        ' take the new field layout.
        adoDestCon = New QWaccess60.Connection With {
          .OpenMode = QWaccess60.OpenModes.FileUpdate,
          .FilePathOverride = sourceDir
        }

        ' The source opens the original template read-only, giving the old record layout.
        adoSourceCon = New QWaccess60.Connection() With {
          .OpenMode = QWaccess60.OpenModes.FileReadOnly
        }

        Try
          adoDestCon.OpenFile(tempPaths("QWT"))
          adoSourceCon.OpenFile(paths("QWT"))

          NotifyProgress("Writing Records...", 0)
          ' If there are no records the loop does not run, and only the variable deletions and
          ' moves below apply.
          Dim totalRecordCount As Integer = adoSourceCon.RecordCount
          For recordNumber = 1 To totalRecordCount

            cancelToken.ThrowIfCancellationRequested()

            ' For example, record 25 of 200 gives 12.5 percent. CInt rounds half to even, so 12 is
            ' reported.
            Dim percentComplete As Double = recordNumber / totalRecordCount * 100.0
            Dim percentCompleteI As Integer = CInt(Math.Floor(percentComplete))
            Dim copyTo As Integer

            If recordNumber Mod 10 = 0 Then
              ' update progress every 10 records
              NotifyProgress($"Writing Records...{recordNumber} of {totalRecordCount}", CInt(percentComplete))
            End If

            ' A record that cannot be read aborts the whole save. Deleted records are skipped, so
            ' the rebuilt file can hold fewer records than the source.
            If adoSourceCon.TryGetRecord(recordNumber, 30) = False Then
              Throw New Exception($"[{NameOf(SaveApplicationInternal)}] {adoSourceCon.FileName} - Error reading record.")
            Else
              If adoSourceCon.Deleted Then
                Continue For
              End If
            End If

            ' Variable 0 is copied as is. Each surviving field is then moved from its old position
            ' (FieldID) to its new one (VariableNumber). For example, a field moved from 3 to 1
            ' gets destination Value(1) = source Value(3). New fields, with FieldID -1, keep the
            ' initialised value.
            adoDestCon.InitRecord()

            '' rules variable
            adoDestCon.Value(0) = adoSourceCon.Value(0)

            For Each field As FieldSchemaModel In appSchema.Fields
              cancelToken.ThrowIfCancellationRequested()

              '' new fields
              If field.FieldID = -1 Then
                Continue For
              End If
              adoDestCon.Value(field.VariableNumber) = adoSourceCon.Value(field.FieldID)

            Next

            ' write the record, then recalculate it
            adoDestCon.PutRecord(0)
            ' The record is written with 0, then RecordNo gives the record number used. That
            ' record is recalculated and written again at the same number.
            copyTo = adoDestCon.RecordNo
            adoDestCon.SetupReCalc(copyTo)
            adoDestCon.ReCalcRecordSlow(copyTo)
            adoDestCon.PutRecord(copyTo)
          Next

          NotifyProgress("Modifying Data...", 100)

        Catch ex As Exception
          LogException(ex)
          Throw
        Finally
          ' Close errors here are only logged, so they cannot hide an exception raised in the copy
          ' loop.
          Try
            adoSourceCon.CloseFile()
          Catch ex As Exception
            LogException(ex)
          End Try
          Try
            adoDestCon.CloseFile()
          Catch ex As Exception
            LogException(ex)
          End Try
          ModelUtils.SafeReleaseComObject(adoSourceCon, NameOf(QWaccess60.Connection))
          ModelUtils.SafeReleaseComObject(adoDestCon, NameOf(QWaccess60.Connection))
        End Try

        ' copy log files 
        CopyFile(paths("LOGS.QWSDB"), tempPaths("LOGS.QWSDB"))
        ' The log database and the ADL files are copied as they are; the rebuild does not change
        ' them.
        CopyFile(paths("ADL"), tempPaths("ADL"))
        CopyFile(paths("ADL6"), tempPaths("ADL6"))

        ' An original FieldID is treated as deleted when no field in the new schema carries it.
        ' For example, originals 1 to 5 with new FieldIDs 1, 2, 4, 5 and -1 gives {3}. originalApp
        ' is always loaded here, because a structure change can only be flagged after the template
        ' was read.
        Dim deletedFieldIDs As New List(Of Integer)

        For Each origField In originalApp.Fields
          If appSchema.Fields.Any(Function(t) t.FieldID = origField.FieldID) = False Then
            deletedFieldIDs.Add(origField.FieldID)
          End If
        Next

        If deletedFieldIDs.Count > 0 Then

          _Logger.LogDebug("[{name}], Removing Variables", NameOf(SaveApplicationInternal))

          NotifyProgress("Removing Variables...", 0)
          Dim command As PELTENOR.Core.Features.Applications.Commands.DeleteVariablesCommand
          Dim commandOptions As PELTENOR.Core.Features.Applications.Commands.DeleteVariablesCommand.Options

          command = New PELTENOR.Core.Features.Applications.Commands.DeleteVariablesCommand(tempPaths("QWT"))
          commandOptions = New PELTENOR.Core.Features.Applications.Commands.DeleteVariablesCommand.Options With {
            .VariableNosToDelete = deletedFieldIDs,
            .[Source] = PELTENOR.Shared.SecurityUtils.GetQualifiedUserName(Nothing, appSchema.UserName)
          }
          ' The deletion runs against the temporary template after the records were copied. The
          ' current user's qualified name is recorded as the source.
          command.Execute(commandOptions)

          NotifyProgress("Removing Variables...", 100)

        End If


        ' address variable positions
        Dim positionChanges As New List(Of PELTENOR.Core.Features.Applications.Commands.VariablePositionChange)

        ' Each surviving field whose FieldID differs from its VariableNumber becomes one move,
        ' From the old number To the new one.
        For Each f As FieldSchemaModel In appSchema.Fields
          If f.FieldID <> -1 AndAlso f.FieldID <> f.VariableNumber Then
            Dim c As PELTENOR.Core.Features.Applications.Commands.VariablePositionChange = New PELTENOR.Core.Features.Applications.Commands.VariablePositionChange

            c.From = f.FieldID
            c.To = f.VariableNumber

            positionChanges.Add(c)
          End If
        Next

        If positionChanges.Count > 0 Then

          _Logger.LogDebug("[{name}], Modifying Variable positions", NameOf(SaveApplicationInternal))

          NotifyProgress("Modifying Variable positions...", 0)
          Dim command As PELTENOR.Core.Features.Applications.Commands.UpdateVariablePositionsCommand
          Dim commandOptions As PELTENOR.Core.Features.Applications.Commands.UpdateVariablePositionsCommand.Options

          command = New PELTENOR.Core.Features.Applications.Commands.UpdateVariablePositionsCommand(tempPaths("QWT"))
          commandOptions = New PELTENOR.Core.Features.Applications.Commands.UpdateVariablePositionsCommand.Options With {
            .PositionChanges = positionChanges
          }
          command.Execute(commandOptions)

          NotifyProgress("Modifying Variable positions...", 100)

        End If

        ' After a rebuild the temporary set holds a full replacement of the data.
        filesReplaced = True

      Else

        ' With no structure change, an existing application's data, index, attribute and log files
        ' are copied unchanged into the temporary set.
        If writeData Then
          filesReplaced = True

          CopyFile(paths("QWD"), tempPaths("QWD"))
          CopyFile(paths("QWI"), tempPaths("QWI"))
          CopyFile(paths("QWA"), tempPaths("QWA"))

          CopyFile(paths("LOGS.QWSDB"), tempPaths("LOGS.QWSDB"))
          CopyFile(paths("ADL"), tempPaths("ADL"))
          CopyFile(paths("ADL6"), tempPaths("ADL6"))

        End If

      End If

    End If

    If saveViews Then
      ' keep form settings
      ' QW Form fields: Data Checks, Generate, Limits, Names, Rules
      ' Field layouts: Sample Edit, ReportEditor
      '
      ' Copy file and thus writing out any changes.
      _Logger.LogDebug("[{name}], Saving views", NameOf(SaveApplicationInternal))

      ' Views are saved only if a QVM file exists. It is copied first, and SaveViews then updates
      ' the temporary copy using the original and new schemas. Only a property change counts as a
      ' replacement.
      If IO.File.Exists(paths("QVM")) Then
        CopyFile(paths("QVM"), tempPaths("QVM"))
        Me.SaveViews(appSchema, originalApp, paths("QWT"), tempPaths("QWT"), appPropertiesChanged)

        If appPropertiesChanged Then
          filesReplaced = True
        End If

      End If
    End If

    If fieldRulesChanged Then

      ' Alarm triggers are cleared only when the temporary set already replaces the data. The two
      ' databases are copied in first if an earlier step has not done so.
      If filesReplaced Then
        ' the SaveApplicationInternal routine does not copy QWD, QWI or QWA files, so we ned to explicitly copy them here, no need to move them though as this is called in the
        ' FinalizeSave routine and the temp bak files are deleted there.

        If Not IO.File.Exists(tempPaths("QWSDB")) Then
          CopyFile(paths("QWSDB"), tempPaths("QWSDB"))
        End If

        If Not IO.File.Exists(tempPaths("LOGS.QWSDB")) Then
          CopyFile(paths("LOGS.QWSDB"), tempPaths("LOGS.QWSDB"))
        End If

        Dim command As PELTENOR.Core.Features.Alarms.Commands.ClearAlarmTriggersForDeletedRulesCommand
        Dim commandOptions As PELTENOR.Core.Features.Alarms.Commands.ClearAlarmTriggersForDeletedRulesCommand.Options

        command = New PELTENOR.Core.Features.Alarms.Commands.ClearAlarmTriggersForDeletedRulesCommand(tempPaths("QWT"))
        commandOptions = New PELTENOR.Core.Features.Alarms.Commands.ClearAlarmTriggersForDeletedRulesCommand.Options With {
          .[Source] = PELTENOR.Shared.SecurityUtils.GetQualifiedUserName(Nothing, appSchema.UserName)
        }
        ' The command works on the temporary template, so the live files stay untouched until the
        ' set is moved into place.
        command.Execute(commandOptions)

      End If

    End If

    ' The script is saved only when the application already has a script file.
    If saveScript AndAlso IO.File.Exists(paths("QWX")) Then

      NotifyProgress("Saving Script File...", 0)
      ' The copy is overwritten in full with the schema's script in ASCII, so any non-ASCII
      ' characters are replaced.
      CopyFile(paths("QWX"), tempPaths("QWX"))
      Using sw As New IO.StreamWriter(tempPaths("QWX"), False, System.Text.Encoding.ASCII)
        sw.Write(appSchema.Script)
        sw.Flush()
      End Using

      ' Write rules update notifications if we have any
      If appSchema.ScriptReferencesUpdated Then
        ' The script-reference note is logged against the application's own template path, not the
        ' temporary one.
        WriteChangeLogOperation(appSchema, paths("QWT"), "AUTO UPDATE SCRIPT REFERENCES",
                                  "APPLICATION SCRIPT", "OBJECT REFERENCES",
                                  "QW 5", "QW 6")
      End If

      NotifyProgress("Saving Script File...", 100)

    End If


    ' Empty QWL and QWM files are created at the application location when missing, so the copies
    ' below always have a source.
    If saveLogs Then

      ' copy out the log renamed to .tmp
      NotifyProgress("Saving Log Files...", 0)

      ' Qw.dat, qw.log & qw.log changed files are missing
      ' recreate missing files if they do not exist
      If Not IO.File.Exists(paths("QWL")) Then
        Using fs = IO.File.Create(paths("QWL"))
        End Using
      End If
      If Not IO.File.Exists(paths("QWM")) Then
        Using fs = IO.File.Create(paths("QWM"))
        End Using
      End If
      CopyFile(paths("QWL"), tempPaths("QWL"))
      CopyFile(paths("QWM"), tempPaths("QWM"))

      ' write out property changes to QWM file
      WriteChangeLog(originalApp, appSchema, tempPaths("QWL"))

      ' The transaction log is refreshed only when there was an original schema to compare
      ' against.
      If originalApp IsNot Nothing Then
        RefreshTransactionLog(appSchema, originalApp.TransactionLogFile, tempPaths("LOG"), originalApp, Nothing)
      End If

      NotifyProgress("Saving Log Files...", 100)

    End If

    ' Afterwards every FieldID equals its VariableNumber, so a later save compares fields against
    ' their new positions and does not treat them as moved again.
    appSchema.ApplicationID = 1

    For Each field As FieldSchemaModel In appSchema.Fields

      cancelToken.ThrowIfCancellationRequested()

      field.FieldID = field.VariableNumber
    Next

  End Sub

  ''' <summary>
  ''' Does a full save into a temporary folder, checks that the written template is not empty, then
  ''' copies every file of the temporary set into the application's directory. If the internal save
  ''' fails, the temporary folder is cleaned up before the error is rethrown.
  ''' </summary>
  Private Sub SaveApplicationAsInternal(appSchema As ApplicationSchemaModel, cancelToken As CancellationToken)

    NotifyProgress("Saving Application...", 0)

    cancelToken.ThrowIfCancellationRequested()

    Dim path As String
    Dim tempPath As String

    Dim paths As Dictionary(Of String, String) = GetFileNamesForModel(appSchema.FileName)
    path = paths("QWT")
    ' The temporary location is built from the template's file name alone, so the temporary set
    ' uses the same file names as the application's set.
    tempPath = GetTempPath(IO.Path.GetFileName(paths("QWT")))

    Try
      ' Every part of the save is requested: data, views, script and logs.
      SaveApplicationInternal(appSchema, path, tempPath, True, True, True, True, cancelToken)
    Catch ex As Exception
      LogException(ex)
      CleanupTempFolder(ModelUtils.GetDirectoryNameOrRoot(tempPath))
      Throw
    End Try

    appSchema.ApplicationID = 1

    ' From here, paths lists the temporary files to copy, and tempPaths is the application's own
    ' file map, used only for the QWM.TMP notification.
    paths = GetFileNamesForModel(tempPath)
    Dim tempPaths = GetFileNamesForModel(appSchema.FileName)

    ' Sanity Check we can open the file we have just written out.
    Dim fi As New IO.FileInfo(paths("QWT"))
    ' A missing or zero-length template stops the save before anything is copied over the
    ' application.
    If fi.Exists Then
      If fi.Length = 0L Then
        Throw New IO.FileFormatException(New Uri(fi.FullName))
      End If
    Else
      Throw New IO.FileNotFoundException("File nout found.", fi.FullName)
    End If
    fi = Nothing

    cancelToken.ThrowIfCancellationRequested()

    Dim directory As String = ModelUtils.GetDirectoryNameOrRoot(appSchema.FileName)
    ' Each temporary file is copied to the application's directory under the same file name,
    ' replacing whatever is there.
    For Each kvp As KeyValuePair(Of String, String) In paths
      Dim oldFileName As String

      oldFileName = kvp.Value

      Dim ext As String = IO.Path.GetExtension(oldFileName).ToUpperInvariant()

      Dim newPathFileName As String = IO.Path.Combine(directory, IO.Path.GetFileName(oldFileName))

      CopyReplace(oldFileName, newPathFileName, True, True)
    Next

    NotifyWorkstationsOfChanges(tempPaths("QWM.TMP"))

    ' This changes the working directory of the whole process to the application's folder.
    IO.Directory.SetCurrentDirectory(ModelUtils.GetDirectoryNameOrRoot(appSchema.FileName))

    ' cleanup temp folder if empty
    CleanupTempFolder(ModelUtils.GetDirectoryNameOrRoot(tempPath))

    ' Progress is reported as complete only after the files are replaced and the temporary folder
    ' is cleaned up.
    NotifyProgress("Saving Application...Complete.", 100)

  End Sub

#End Region

End Class ' LegacyDataProvider class 
