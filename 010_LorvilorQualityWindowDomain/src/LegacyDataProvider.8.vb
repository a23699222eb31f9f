' Reads and writes legacy application files through the QWaccess60 COM connection.
' OpenApplicationFile resolves the template path and opens it read-only. It copies the
' connection's settings, first and last record times, rules, fields and stored views into an
' ApplicationSchemaModel, and its Finally block closes and releases the connection.
' LoadApplication checks that the file exists, then delegates to LoadApplicationSchema.
' SaveApplicationFileInternal writes the whole schema to a temporary folder, then copies each
' companion file over the originals, checking the cancellation token between steps. Each public
' method runs its body inside LoadAndTimeMethod, tagged with the method's name.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Lorvilor.QualityWindow.Models
Imports PELTENOR.Core.Configuration.Options
Imports QW.Logging

Partial Public Class LegacyDataProvider
    Inherits DataProvider

#Region "Public Methods"

    ''' <summary>
    ''' Builds a schema model from an application file path. A source that is not a String throws
    ''' ArgumentException before any COM object is created. Any later failure is logged and
    ''' rethrown, and the connection is still closed and released.
    ''' </summary>
    Public Function OpenApplicationFile(ByVal source As Object) As ApplicationSchemaModel
        Return LoadAndTimeMethod(Function(logTimer As ExecutionTimer)

                                     Dim f As QWaccess60.Field
                                     Dim pe As QWaccess60.PropertyEntry
                                     Dim view As QWaccess60.View
                                     Dim r As QWaccess60.Rule
                                     Dim field As FieldSchemaModel
                                     Dim connection As QWaccess60.Connection = Nothing
                                     Dim model As ApplicationSchemaModel
                                     Dim filePaths As Dictionary(Of String, String)
                                     Dim filePath As String

                                     If TypeOf source Is String Then
                                         filePath = Convert.ToString(source)
                                     Else
                                         Throw New ArgumentException("Invalid argument. Expecting string.", "source")
                                     End If

                                     ' The match ignores case because the extension is upper-cased
                                     ' first. The ".QWT" and ".QWT6" cases are empty, so those
                                     ' paths are kept as they are. A data file is redirected to
                                     ' its template: "plant.qwd" becomes "plant.QWT", and ".QWD6"
                                     ' becomes ".QWT6". Any other extension passes through
                                     ' unchanged.
                                     Select Case (Path.GetExtension(filePath)).ToUpper
                                         Case ".QWT"
                                         Case ".QWT6"
                                         Case ".QWD"
                                             filePath = Path.ChangeExtension(filePath, ".QWT")
                                         Case ".QWD6"
                                             filePath = Path.ChangeExtension(filePath, ".QWT6")
                                     End Select

                                     ' The connection is created before the outer Try, so the
                                     ' Finally block always has an object to close and release.
                                     connection = New QWaccess60.Connection()
                                     connection.OpenMode = QWaccess60.OpenModes.FileReadOnly

                                     model = New ApplicationSchemaModel

                                     Try

                                         ' This inner Try only converts COM errors raised while
                                         ' opening into an exception that names the file. Other
                                         ' exception types propagate unchanged to the outer Catch.
                                         Try
                                             connection.OpenFile(filePath)
                                         Catch ex As System.Runtime.InteropServices.COMException
                                             ' Rethrow to more clearly indicate which file couldn't be opened
                                             Throw New ApplicationException(String.Format("Unable to open application file {0}.", filePath), ex)
                                         End Try

                                         '' Force the working directory to be the path of the file we're opening.
                                         Environment.CurrentDirectory = connection.FilePath

                                         ' ApplicationID is fixed at 1, the same value the save
                                         ' path assigns.
                                         model.ApplicationID = 1
                                         model.FileName = filePath

                                         model.Annotate1 = connection.Annotate1

                                         model.Annotate2 = connection.Annotate2
                                         model.AttrDowntime = connection.AttrDowntime
                                         model.AttrWeight = connection.AttrWeight
                                         model.AttrWeightDesc = connection.AttrWeightDesc
                                         model.AttrUnits = connection.AttrUnits
                                         model.AttrUnitsDesc = connection.AttrUnitsDesc
                                         model.AttrFreqDesc = connection.AttrFreqDesc
                                         model.AttrInterval = connection.AttrInterval
                                         model.AttrIntervalDesc = connection.AttrIntervalDesc
                                         model.AttrIntervalTime = connection.AttrIntervalTime
                                         model.AttrNormal = connection.AttrNormal
                                         model.AttrNormalDesc = CStr(connection.AttrNormalDesc)
                                         model.XAxis = CType(connection.Xaxis, Integer)
                                         model.AutoNumber = connection.autoNumber
                                         model.CommandText = connection.SQL
                                         model.ConnectionString = connection.Connection
                                         model.DatabaseType = connection.DBType
                                         ' Help and log file paths are stored relative to the
                                         ' application file. Popup paths get the same treatment
                                         ' below and are made absolute again through AbsolutePath
                                         ' before loading.
                                         model.HelpFile = ModelUtils.PathRelative(filePath, connection.HelpFile)
                                         model.History = connection.History
                                         model.LimitMax = connection.LimitMax
                                         model.LimitMin = connection.LimitMin
                                         model.LimitPercent = connection.LimitPercent
                                         model.LockVar = connection.LockVar
                                         model.TransactionLogFile = ModelUtils.PathRelative(filePath, connection.LogFile)
                                         model.PostProcess = connection.PostProcess
                                         model.PreProcess = connection.PreProcess
                                         model.RecordLength = connection.RecordLen
                                         model.SecurityField = connection.SecVariable

                                         ' The connection's SecLevel value is parsed into the
                                         ' flags enum by the enum's TypeDescriptor converter. A
                                         ' value the converter rejects throws, and the outer Catch
                                         ' logs that and aborts the load.
                                         model.SecurityLevel = CType(TypeDescriptor.GetConverter(GetType(Constants.SecurityLevelFlags)).ConvertFrom(connection.SecLevel), Constants.SecurityLevelFlags)

                                         model.Title = connection.Title
                                         model.Version = connection.Version
                                         model.Screens = CType(connection.Screens, Constants.ApplicationScreenFlags)
                                         model.ShowMessageLog = connection.ShowMessageLog

                                         ' These three settings come from the options created for
                                         ' this file path, not from the COM connection.
                                         With ApplicationOptions.Create(filePath)
                                             model.CellEditMode = .CellEditMode
                                             model.RecalculateAlarmsOnEdit = .RecalculateAlarmsOnEdit
                                             model.RecordIdentifierVariable = .RecordIdentifierVariable
                                         End With

                                         '' Get time bounds
                                         connection.SeekFirst()
                                         ' Reads the first record after SeekFirst and fails the
                                         ' whole load if none can be read. Column 0 of that record
                                         ' is then read as an OLE Automation date number to give
                                         ' the earliest record time.
                                         If Not connection.TryGetNext(CShort(30)) Then
                                             Throw New ApplicationException(String.Format("Unable to read application file {0}.", filePath))
                                         End If
                                         model.FirstDateTime = Date.FromOADate(connection(0))

                                         connection.SeekLast()
                                         ' Mirrors the step above from the end of the file,
                                         ' reading backward after SeekLast to get the latest
                                         ' record time.
                                         If Not connection.TryGetPrev(CShort(30)) Then
                                             Throw New ApplicationException(String.Format("Unable to read application file {0}.", filePath))

                                         End If
                                         model.LastDateTime = Date.FromOADate(connection(0))

                                         ' The rule list is cleared before filling, so it holds
                                         ' only the connection's rules. Every rule gets RuleID 0.
                                         ' The description joins the three stored parts with no
                                         ' separator.
                                         model.Rules.Clear()
                                         For Each r In connection.Rules
                                             Dim rule As New RuleModel
                                             rule.Name = CStr(r.Name)
                                             rule.Condition = CStr(r.Cond)
                                             rule.Description = String.Concat(r.Desc1, r.Desc2, r.Desc3)
                                             rule.RuleID = 0
                                             rule.Max = CInt(r.Max)
                                             rule.Min = CInt(r.Min)
                                             rule.Zone = CStr(r.Zone)
                                             model.Rules.Add(rule)
                                         Next

                                         For Each f In connection.Fields
                                             field = New FieldSchemaModel

                                             ' FieldID and VariableNumber both take the field's
                                             ' variable number.
                                             field.FieldID = f.VariableNo
                                             field.HelpFile = ModelUtils.PathRelative(filePath, CStr(f.HelpFile))
                                             field.InputFile = ModelUtils.PathRelative(filePath, CStr(f.InputFile))
                                             field.Length = f.Length
                                             field.DisplayLength = f.DisplayLength
                                             field.Name = CStr(f.Name)
                                             field.OutputFile = ModelUtils.PathRelative(filePath, CStr(f.OutputFile))
                                             field.Type = ConvertFieldTypeString(f.FieldType.ToString())
                                             field.Sample = CInt(f.Sample)
                                             field.Units = CStr(f.Units)
                                             ' UpperCase is true only when the flag's text is
                                             ' exactly "Y". A lower-case "y" or any other value
                                             ' gives False.
                                             field.UpperCase = CBool(IIf(f.UpperCase.ToString() = "Y", True, False))
                                             field.VariableNumber = CInt(f.VariableNo)

                                             field.AverageCount = f.AvgCount
                                             field.Calculation = CStr(f.Calculation)
                                             field.RangeField = f.Range

                                             field.Decimals = CInt(f.Decimals)
                                             field.LimitMethod = f.LimitMethod
                                             field.MaximumValue = f.Maximum
                                             ' Each control and specification limit is combined
                                             ' with its flag text by JoinLimit, so the model keeps
                                             ' one value per limit instead of a flag and a number.
                                             field.USL = JoinLimit(CStr(f.USLflag), CType(f.USL, Double))
                                             field.UCL = JoinLimit(CStr(f.UCLflag), CType(f.UCL, Double))
                                             field.UWL = JoinLimit(CStr(f.UWLflag), CType(f.UWL, Double))
                                             field.TGT = JoinLimit(CStr(f.TGTflag), CType(f.TGT, Double))
                                             field.LWL = JoinLimit(CStr(f.LWLflag), CType(f.LWL, Double))
                                             field.LCL = JoinLimit(CStr(f.LCLflag), CType(f.LCL, Double))
                                             field.LSL = JoinLimit(CStr(f.LSLflag), CType(f.LSL, Double))

                                             field.MinimumValue = f.Minimum
                                             field.TargetMethod = f.TargetMethod
                                             field.Relation = CStr(f.Relation)
                                             field.ReportType = ConvertReportTypeString(CStr(f.ReportType))
                                             field.Rules = CStr(f.Rules)
                                             field.CompanionDataField = CInt(f.CompData)
                                             field.PopupFile = ModelUtils.PathRelative(filePath, CStr(f.Popup))
                                             field.KeyID = CInt(f.KeyID)
                                             field.LookupField = CInt(f.Lookup)
                                             field.FormatString = CStr(f.FormatString)
                                             field.CrossReference = CStr(f.XRef)
                                             field.Category = CStr(f.Category)

                                             ' A single column encodes three states. "P" means
                                             ' protected but not required, "Y" means required, and
                                             ' anything else means neither.
                                             Select Case (f.Required)
                                                 Case "P"
                                                     field.Protected = True
                                                     field.Required = False
                                                 Case "Y"
                                                     field.Protected = False
                                                     field.Required = True
                                                 Case Else
                                                     field.Protected = False
                                                     field.Required = False
                                             End Select
                                             ' Popup contents are loaded only for Popup and
                                             ' Multipicklist fields that have a popup path. Other
                                             ' field types keep just the relative path.
                                             If (field.Type = Constants.FieldType.Popup OrElse field.Type = Constants.FieldType.Multipicklist) Then
                                                 If Not String.IsNullOrEmpty(field.PopupFile) Then
                                                     field.Popup = LoadPopup(AbsolutePath(field.PopupFile))
                                                 End If
                                             End If

                                             ' Every property entry of the field is copied into
                                             ' the model's property collection by name.
                                             For Each pe In f.Properties
                                                 field.Properties(pe.Name) = pe.value
                                             Next

                                             model.Fields.Add(field)

                                         Next


                                         ' The views directory must be loaded before the Views
                                         ' collection is read.
                                         connection.LoadViewsDirectory()

                                         If connection.Views.Count > 0 Then

                                             For Each view In connection.Views

                                                 model.StoredQueries.Add(New StoredQueryModel With {.ID = view.No, .Name = CStr(view.Name)})

                                             Next

                                         End If

                                         ' Each stored query's file is looked up under "V" plus
                                         ' its ID, so view 3 uses key "V3". A key missing from the
                                         ' dictionary throws, which is logged and rethrown below.
                                         ' The view schema is then loaded from the resolved file.
                                         filePaths = GetFileNamesForModel(model)
                                         For Each query In model.StoredQueries
                                             query.FileName = filePaths(String.Concat("V", CStr(query.ID)))
                                             query.ViewSchema = LoadViewSchema(query.FileName)
                                         Next

                                     Catch ex As Exception
                                         ' The bare Throw keeps the original stack trace after
                                         ' logging.
                                         LogException(ex)
                                         Throw

                                     Finally
                                         ' A failure while closing is logged and swallowed. This
                                         ' keeps any exception already in flight from being
                                         ' replaced and lets the COM release on the next line
                                         ' still run.
                                         Try
                                             connection.CloseFile()
                                         Catch ex As Exception
                                             LogException(ex)
                                         End Try
                                         ModelUtils.SafeReleaseComObject(connection, "Connection")
                                     End Try

                                     Return model
                                 End Function, "OpenApplicationFile")
    End Function

    ''' <summary>
    ''' Rejects a null source or a path that does not exist before LoadApplicationSchema is called.
    ''' </summary>
    Public Overrides Function LoadApplication(ByVal source As Object) As ApplicationSchemaModel
        Return LoadAndTimeMethod(Function(logTimer As ExecutionTimer)
                                     If source Is Nothing Then
                                         Throw New ArgumentNullException("source")
                                     End If
                                     If Not File.Exists(CStr(source)) Then
                                         Throw New FileNotFoundException("File not found.", source.ToString())
                                     End If

                                     Return LoadApplicationSchema(source)

                                 End Function, "LoadApplication")
    End Function

    ''' <summary>
    ''' Saves in two phases. All files are first written under a temporary path, and only after that
    ''' write succeeds are the originals overwritten.
    ''' </summary>
    Public Sub SaveApplicationFileInternal(ByVal source As ApplicationSchemaModel, ByVal token As CancellationToken)
        LoadAndTimeMethod(Sub(logTimer As ExecutionTimer)

                              token.ThrowIfCancellationRequested()

                              Dim filePaths As Dictionary(Of String, String) = GetFileNamesForModel(source)
                              ' The temporary target keeps the same file name as the model's QWT
                              ' file.
                              Dim targetPath As String = GetTempPath(Path.GetFileName(filePaths("QWT")))

                              Try
                                  ' A failure while writing the temporary copy is logged and
                                  ' rethrown before any original file is touched.
                                  SaveApplicationSchemaInternal(source, targetPath, token)

                              Catch ex As Exception
                                  'Log exception and rethrow
                                  LogException(ex)
                                  Throw
                              End Try

                              'all files written to disk, copy onto original
                              source.ApplicationID = 1

                              ' Both dictionaries are built with the same key scheme, from the
                              ' temporary path and from the original model. Each key therefore
                              ' pairs a freshly written file with the file it replaces.
                              Dim sourceFilesToCopy As Dictionary(Of String, String) = GetFileNamesForModel(targetPath)
                              Dim targetFilesToCopy As Dictionary(Of String, String) = GetFileNamesForModel(source)

                              ' This is the last check before originals start being overwritten.
                              ' After it, cancellation is observed only between stored-query
                              ' copies.
                              token.ThrowIfCancellationRequested()

                              CopyReplace(sourceFilesToCopy("QWT"), targetFilesToCopy("QWT"), True, False)
                              CopyReplace(sourceFilesToCopy("QVM"), targetFilesToCopy("QVM"), True, False)

                              For Each sv As StoredQueryModel In source.StoredQueries

                                  token.ThrowIfCancellationRequested()

                                  ' A view file is copied only when its "V" key exists for both
                                  ' the temporary set and the original set.
                                  If sourceFilesToCopy.ContainsKey(String.Concat("V", sv.ID.ToString())) Then
                                      If targetFilesToCopy.ContainsKey(String.Concat("V", sv.ID.ToString())) Then
                                          CopyReplace(sourceFilesToCopy(String.Concat("V", sv.ID.ToString())), targetFilesToCopy(String.Concat("V", sv.ID.ToString())), True, False)
                                      End If
                                  End If

                              Next

                              CopyReplace(sourceFilesToCopy("QWX"), targetFilesToCopy("QWX"), True, False)
                              CopyReplace(sourceFilesToCopy("QWL"), targetFilesToCopy("QWL"), True, False)
                              CopyReplace(sourceFilesToCopy("QWM"), targetFilesToCopy("QWM"), True, False)
                              CopyReplace(sourceFilesToCopy("LOG"), targetFilesToCopy("LOG"), True, False)

                              ' Workstations are notified using the original location's QWM.TMP
                              ' path.
                              NotifyWorkstationsOfChanges(targetFilesToCopy("QWM.TMP"))

                              ' The working directory is set back to the application's folder
                              ' before the temporary folder is removed.
                              Directory.SetCurrentDirectory(ModelUtils.GetDirectoryNameOrRoot(source.FileName))

                              CleanupTempFolder(ModelUtils.GetDirectoryNameOrRoot(targetPath))

                          End Sub, "SaveApplicationFileInternal")
    End Sub

#End Region

End Class
