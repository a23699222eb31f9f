' Wraps an ApplicationSchemaModel from AdminViewModel.Instance.DataService in a view-model that a
' property grid can edit, with change tracking, undo recording and validation. InitializeViewModel
' copies the model into private backing fields and builds the field, rule and stored-query lists.
' Setters edit only those copies, and AcceptChanges writes them back just before any save, clone
' or save-as hands the model to the data service. A field's list position sets its variable
' number, and UpdatePointers remaps every stored variable reference, calculation text included. A
' failed save restores dirty flags from a cache of changed fields.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.IO
Imports System.Windows.Forms
Imports PELTENOR.Data
Imports Lorvilor.QualityWindow.Models
Imports Lorvilor.QualityWindow.Models.Constants
Imports Lorvilor.QualityWindow.Validation
Imports System.Runtime.CompilerServices
Imports QW.Logging

''' <summary>
''' Notifying setters below share one pattern: return early when the value is unchanged, call
''' OnPropertyChanging (which records an undo unit), assign, then call OnPropertyChanged (which also
''' raises DirtyStateChanged). FileName and ID skip the changing step, so editing them records no
''' undo unit.
''' </summary>
<TypeConverter(GetType(ApplicationViewModelTypeConverter)), DefaultProperty("Title")>
Public Class ApplicationViewModel : Inherits BaseViewModel : Implements IDisposable

    ''' <summary>
    ''' Ordinary log messages go to _Logger; _TimingLogger is handed only to the ExecutionTimer
    ''' Using blocks that wrap each operation.
    ''' </summary>
    Private ReadOnly _Logger As QWLogger = New QWLogger(GetType(ApplicationViewModel))
    Private ReadOnly _TimingLogger As QWLogger = New QWLogger(GetType(ApplicationViewModel), True)
    ''' <summary>
    ''' Holds the fields that were dirty when AcceptChanges last ran. AcceptChanges clears their
    ''' flags, so if the data service then throws, the save methods use this list to mark those
    ''' fields changed again.
    ''' </summary>
    Private ReadOnly _ChangedFieldsCache As New List(Of FieldViewModel)
    ''' <summary>
    ''' Ordered list of field property keys known to the application. It starts with XREF and
    ''' CATEGORY and grows with every key found on loaded fields. InitializeViewModel never resets
    ''' it, so keys gathered by an earlier load remain.
    ''' </summary>
    Private _PropertiesMasterList As New List(Of String) From {"XREF", "CATEGORY"}

    ''' <summary>
    ''' The schema being edited. Only AcceptChanges writes view-model state into it, and
    ''' RejectChanges rebuilds the view-model from it, so between those calls it holds the last
    ''' loaded or accepted state.
    ''' </summary>
    Private _Model As ApplicationSchemaModel
    Private _Lock As FileStream

    ''' <summary>
    ''' A new instance is built from a fresh data-service model and then flagged new. That makes
    ''' Save skip its archive step and makes Script start with an empty file name.
    ''' </summary>
    Public Sub New()
        Create()
        SetNew()
    End Sub

    ''' <summary>
    ''' Values are assigned to backing fields, not properties. Loading therefore raises no
    ''' PropertyChanging or PropertyChanged events, records no undo units and does not mark the
    ''' application dirty.
    ''' </summary>
    Private Sub InitializeViewModel()

        _Annotate1 = _Model.Annotate1
        _Annotate2 = _Model.Annotate2
        _AttrDowntime = _Model.AttrDowntime
        _AttrFreqDesc = _Model.AttrFreqDesc
        _AttrInterval = _Model.AttrInterval
        _AttrIntervalDesc = _Model.AttrIntervalDesc
        _AttrIntervalTime = _Model.AttrIntervalTime
        _AttrNormal = _Model.AttrNormal
        _AttrNormalDesc = _Model.AttrNormalDesc
        _AttrUnits = _Model.AttrUnits
        _AttrUnitsDesc = _Model.AttrUnitsDesc
        _AttrWeight = _Model.AttrWeight
        _AttrWeightDesc = _Model.AttrWeightDesc
        _AutoNumber = _Model.AutoNumber
        _CommandText = _Model.CommandText
        _ConnectionString = _Model.ConnectionString
        _DatabaseType = _Model.DatabaseType
        _HelpFile = _Model.HelpFile
        _History = _Model.History
        _ID = _Model.ApplicationID
        _LimitMax = _Model.LimitMax
        _LimitMin = _Model.LimitMin
        _LimitPercent = _Model.LimitPercent
        _LockVar = _Model.LockVar
        _LogFile = _Model.TransactionLogFile
        _PostProcess = _Model.PostProcess
        _PreProcess = _Model.PreProcess
        _RecordLength = _Model.RecordLength
        _Screens = _Model.Screens
        _SecurityField = _Model.SecurityField
        _SecurityLevel = _Model.SecurityLevel
        _Title = _Model.Title
        _Version = _Model.Version
        _XAxis = _Model.XAxis

        ' AcceptChanges writes FileName back to the model. IsLocked, FirstDateTime and
        ' LastDateTime are read-only here and change only when a model is loaded again.
        _FileName = _Model.FileName
        _IsLocked = _Model.IsLocked
        _FirstDateTime = _Model.FirstDateTime
        _LastDateTime = _Model.LastDateTime


        ' These three are nullable, so Nothing from the model is kept as a distinct unset state
        ' rather than becoming False or 0.
        _CellEditMode = _Model.CellEditMode
        _RecalculateAlarmsOnEdit = _Model.RecalculateAlarmsOnEdit
        _RecordIdentifierVariable = _Model.RecordIdentifierVariable

        ' Existing collections are cleared and reused rather than replaced. Anything holding a
        ' reference to Rules, StoredQueries or Fields therefore sees the reloaded contents through
        ' the same object.
        If _Errors IsNot Nothing Then
            _Errors.Clear()
        Else
            _Errors = New Dictionary(Of String, String)
        End If

        If _Rules IsNot Nothing Then
            _Rules.Clear()
        Else
            _Rules = New BindingListEx(Of RuleViewModel)
        End If

        If _Views IsNot Nothing Then
            _Views.Clear()
        Else
            _Views = New BindingListEx(Of StoredQueryViewModel)
        End If

        ' The handlers are detached before clearing. This stops FieldsBeforeRemoveItem from
        ' vetoing removals and stops FieldsListChanged from renumbering or marking the application
        ' modified while old fields are discarded. Any exception from Clear is ignored and loading
        ' continues.
        If _Fields IsNot Nothing Then
            RemoveHandler _Fields.BeforeRemoveItem, AddressOf FieldsBeforeRemoveItem
            RemoveHandler _Fields.ListChanged, AddressOf FieldsListChanged
            Try
                _Fields.Clear()
            Catch ex As Exception
            End Try
        Else
            _Fields = New BindingListEx(Of FieldViewModel)
        End If

        'Load Fields
        Dim lastField As FieldViewModel = Nothing
        Dim itm As FieldViewModel
        ' Fields are added in model order, and each gets its Index set to its list position.
        ' AcceptChanges later turns that position into VariableNumber as Index + 1.
        For Each fieldVM As FieldSchemaModel In _Model.Fields
            itm = New FieldViewModel(fieldVM)
            _Fields.Add(itm)
            With _Fields.Last
                .SetIndex(_Fields.Count - 1)
                ' The back-reference is set here because FieldsListChanged, which sets it for
                ' added items, is detached while loading.
                .Application = Me

                ' Update the Master List
                For Each property_name As String In fieldVM.Properties.Keys
                    ' Keys match by case-sensitive string equality, so 'Xref' and 'XREF' would
                    ' both be kept. New keys are appended, which preserves first-seen order.
                    If Not _PropertiesMasterList.Contains(property_name) Then
                        _PropertiesMasterList.Add(property_name)
                    End If
                Next
            End With

            lastField = itm
        Next
        ' RefreshReferences runs only on the final field, after every field is in the list and
        ' linked to this application. With no fields the call is skipped.
        If lastField IsNot Nothing Then
            lastField.RefreshReferences()
        End If
        ' The handlers are attached only after the loop, so the adds above did not trigger
        ' renumbering or SetModified.
        AddHandler _Fields.BeforeRemoveItem, AddressOf FieldsBeforeRemoveItem
        AddHandler _Fields.ListChanged, AddressOf FieldsListChanged

        'Load Rules
        For Each rule As RuleModel In _Model.Rules
            _Rules.Add(New RuleViewModel(rule))
        Next

        'Load Views
        For Each view As StoredQueryModel In _Model.StoredQueries
            _Views.Add(New StoredQueryViewModel(view))
        Next

    End Sub

#Region "File"

    ''' <summary>
    ''' Makes sure a QWArchive folder exists next to the application file, or at the root when
    ''' ModelUtils finds no directory. It then passes the application file name to the admin
    ''' view-model's file-pack display.
    ''' </summary>
    Public Sub FilePack()
        Using logTimer As ExecutionTimer = New ExecutionTimer(_TimingLogger, "FilePack")

            _Logger.LogInfo("[{name}] called for {filename}", "FilePack", FileName)
            Dim strShortFN As String = Path.GetFileNameWithoutExtension(FileName)

            Dim archiveFolder As String = Path.Combine(ModelUtils.GetDirectoryNameOrRoot(FileName), "QWArchive")
            Dim archiveName As String = String.Concat(strShortFN, "[", Date.Now.Year, "_", Date.Now.Month, "_", Date.Now.Day, " ", Date.Now.Hour, "_", Date.Now.Minute, "_", Date.Now.Second, "].zip")

            ' Directory.CreateDirectory does nothing for an existing folder; the check only skips
            ' the call.
            If Not Directory.Exists(archiveFolder) Then
                Directory.CreateDirectory(archiveFolder)
            End If

            archiveFolder = Path.Combine(archiveFolder, archiveName)
            AdminViewModel.Instance.ShowFilePack(FileName, "")

        End Using
    End Sub

    ''' <summary>
    ''' Backup the current version of the application.
    ''' </summary>
    Public Sub Archive(Optional archiveSuffix As String = "")
        ' The suffix is passed to the data service unchanged. Clean, Rename and Save pass
        ' 'Refresh', 'Rename' and 'Save'; callers that omit it pass an empty suffix.
        Using logTimer As ExecutionTimer = New ExecutionTimer(_TimingLogger, "Archive")
            _Logger.LogInfo("[{name}] called for {filename} ({suffix})", "Archive", FileName, archiveSuffix)

            AdminViewModel.Instance.DataService.ArchiveApplication(FileName, archiveSuffix)
        End Using
    End Sub

    ''' <summary>
    ''' Backup the application with a new name.
    ''' </summary>
    ''' <param name="destfilename">
    ''' Location where the copy of the file will be located at.
    ''' </param>
    Public Sub ArchiveAs(destfilename As String)
        ' Asks the data service to back up the file at FileName to destfilename. Unlike Archive
        ' this is not logged, and FileName stays the same afterwards.
        Using logTimer As ExecutionTimer = New ExecutionTimer(_TimingLogger, "ArchiveAs")
            AdminViewModel.Instance.DataService.BackupApplication(Me.FileName, destfilename)
        End Using
    End Sub

    ''' <summary>
    ''' Copied from the model by InitializeViewModel and Create. Delete and Dispose check it and
    ''' call UnLock when it is set.
    ''' </summary>
    Public ReadOnly Property IsLocked As Boolean
        Get
            Return _IsLocked
        End Get
    End Property
    Private _IsLocked As Boolean

    Public Sub Lock()
    End Sub

    Public Sub UnLock()
    End Sub

    ''' <summary>
    '''Refresh the application to contain what ever changes are on the share composed by changes from multiple users
    ''' </summary>
    Public Sub Clean(token As System.Threading.CancellationToken)

        ' The backup runs first and takes no token, so it runs even when cancellation was already
        ' requested. Only CleanApplication receives the token, and the in-memory view-model is not
        ' reloaded here afterwards.
        Using logTimer As ExecutionTimer = New ExecutionTimer(_TimingLogger, "Clean")
            ' backup by naming convention with the field 'refresh'
            _Logger.LogInfo("[{name}] called for {filename}", "Clean", FileName)
            Archive("Refresh")
            AdminViewModel.Instance.DataService.CleanApplication(FileName, token)
        End Using
    End Sub

    ''' <summary>
    ''' Creates a new application
    ''' </summary>
    Public Sub Create()

        ' The model's values are loaded first, and then the general settings are overwritten with
        ' fixed defaults directly on the backing fields. This produces no change notifications or
        ' undo units, so a new application does not start out dirty.
        _Model = AdminViewModel.Instance.DataService.CreateApplication()
        InitializeViewModel()

        ' History 100, LimitMin 20, LimitMax 100, LimitPercent 20 and the title match the
        ' DefaultValue attributes on those properties. The grid therefore shows them as defaults
        ' until they are edited.
        _History = 100

        _Title = "Untitled Application"
        _PreProcess = ""
        _PostProcess = ""
        _LimitMin = 20
        _LimitMax = 100
        _LimitPercent = 20
        _CommandText = ""
        _ConnectionString = ""
        _LogFile = ""
        _SecurityField = 0
        _SecurityLevel = SecurityLevelFlags.NoRestrictions
        _Version = 6.0

        ' IsLocked is read again from the model after the defaults are applied.
        _IsLocked = _Model.IsLocked

    End Sub

    ''' <summary>
    ''' Null or empty arguments fall back to 'Untitled'. The object initializer runs after the
    ''' constructor, so each assignment goes through a property setter: an undo unit is recorded and
    ''' DirtyStateChanged is raised for each one. FileName is assigned first because the LogFile
    ''' setter makes its value relative to FileName.
    ''' </summary>
    Public Shared Function CreateNew(fileName As String, title As String) As ApplicationViewModel

        If String.IsNullOrEmpty(fileName) Then fileName = "Untitled"
        If String.IsNullOrEmpty(title) Then title = "Untitled"
        ' Path.ChangeExtension turns 'Untitled' into 'Untitled.LOG' before the LogFile setter
        ' makes it relative. XAxis 1 and Annotate2 2 point at variable numbers 1 and 2. Annotate1
        ' 0 is the value Validate treats as unset and skips.
        Return New ApplicationViewModel With {.FileName = fileName, _
                                              .LogFile = Path.ChangeExtension(fileName, ".LOG"), _
                                              .Title = title,
                                              .XAxis = 1, _
                                              .Annotate2 = 2, _
                                              .Annotate1 = 0}
    End Function

    ''' <summary>
    ''' Deletes the current application.
    ''' </summary>
    Public Sub Delete()
        ' _isDeleted is set before the data service deletes the application. The recent-file entry
        ' is then removed and listeners are notified before Close detaches this instance from the
        ' admin view-model.
        Using logTimer As ExecutionTimer = New ExecutionTimer(_TimingLogger, "Delete")
            _Logger.LogInfo("[{name}] called for {filename}", "Delete", FileName)
            If IsLocked Then UnLock()

            _isDeleted = True

            'Remove the application from settings and delete application
            With AdminViewModel.Instance

                .DataService.DeleteApplication(FileName)
                .Settings.RemoveRecentFile(FileName)
                .RaiseRecentFilesListChanged()

                Close()
            End With
        End Using
    End Sub

    ''' <summary>
    ''' Only the data service is called here. Unlike Delete, this leaves the recent-file list,
    ''' _isDeleted and the open view-model untouched.
    ''' </summary>
    Public Sub DeleteData()
        Using logTimer As ExecutionTimer = New ExecutionTimer(_TimingLogger, "DeleteData")
            With AdminViewModel.Instance
                .DataService.DeleteApplicationData(FileName)
            End With
        End Using
    End Sub

    ''' <summary>
    ''' Renames the current application.
    ''' </summary>
    Public Sub Rename(newName As String, newTitle As String)

        ' A 'Rename' backup is taken before the data service renames the files. The old name then
        ' leaves the recent-file list, FileName switches to newName, and ReOpen loads from that
        ' path, which re-adds the new name to recent files. Title ends up as whatever the renamed
        ' file holds, not an assignment from newTitle here.
        Using logTimer As ExecutionTimer = New ExecutionTimer(_TimingLogger, "Rename")
            _Logger.LogInfo("[{name}] called for {filename}", "Rename", FileName)
            Archive("Rename")

            'Rename the application
            With AdminViewModel.Instance

                .DataService.RenameApplication(FileName, newName, newTitle)

                'Change the recent file that was stored
                .Settings.RemoveRecentFile(FileName)

                'Change the filename and title.
                FileName = newName

                ReOpen()
                ' Clears the change flag after the reload so the renamed application does not
                ' start out dirty.
                SetUnchanged()


            End With
        End Using
    End Sub

    ''' <summary>
    ''' Replaces the model with one loaded from source and rebuilds all view-model state from it.
    ''' SetOld then marks the application as existing, which enables the archive step in Save and
    ''' loading the script from disk. Recent files and the open events are left to Open.
    ''' </summary>
    Public Sub Load(source As Object)
        Using logTimer As ExecutionTimer = New ExecutionTimer(_TimingLogger, "Load")
            _Logger.LogInfo("[{name}] called for {filename}", "Load", source)

            'Load the application model
            _Model = AdminViewModel.Instance.DataService.LoadApplication(source)
            InitializeViewModel()
            SetOld()

        End Using
    End Sub

    ''' <summary>
    ''' Opens an application from the specified file name that contains the schema.
    ''' </summary>
    ''' <param name="source">
    ''' Must be in the QWS file format.
    ''' </param>
    Public Sub Open(source As Object)

        ' Settings are updated and persisted with AcceptChanges before
        ' RaiseRecentFilesListChanged, so its handlers read the updated list. OpenComplete and
        ' DirtyStateChanged are raised last, once loading has finished.
        Using logTimer As ExecutionTimer = New ExecutionTimer(_TimingLogger, "Open")
            _Logger.LogInfo("[{name}] called for {filename}", "Open", source)

            'Load the application model
            Load(source)

            'Update the settings and refresh the recent file list
            With AdminViewModel.Instance
                .Settings.AddRecentFile(FileName)
                ' FilePath comes from the FileName that the loaded model supplies, not from
                ' source.
                .Settings.LastDirectory = FilePath
                .Settings.AcceptChanges()

                .RaiseRecentFilesListChanged()
            End With

            RaiseEvent OpenComplete(Me, EventArgs.Empty)
            RaiseEvent DirtyStateChanged(Me, EventArgs.Empty)
        End Using

    End Sub

    ''' <summary>
    ''' ReOpens the Application to refresh the latest changes
    ''' </summary>
    Public Sub ReOpen()
        ' Runs the whole Open path on the current FileName. Every unsaved edit is discarded, the
        ' recent-file list is touched again and OpenComplete fires again.
        Using logTimer As ExecutionTimer = New ExecutionTimer(_TimingLogger, "ReOpen")
            _Logger.LogInfo("[{name}] called for {filename}", "ReOpen", FileName)
            'Load the application model
            Open(FileName)

        End Using
    End Sub

    ''' <summary>
    ''' Imports an application from the specified file name that contains the schema and the data.
    ''' </summary>
    ''' <param name="source">
    ''' Must be in the QWS file format.
    ''' </param>
    Public Sub Import(source As Object)
        ' The model's ApplicationID is set to -1 before InitializeViewModel copies it, so ID reads
        ' -1 afterwards. Unlike Load, the new or old state is left as it was, and no recent-file
        ' update or open event occurs.
        Using logTimer As ExecutionTimer = New ExecutionTimer(_TimingLogger, "Import")
            _Logger.LogInfo("[{name}] called for {filename}", "Import", source)

            'Load the application model
            _Model = AdminViewModel.Instance.DataService.LoadApplication(source)
            _Model.ApplicationID = -1

            'Initialize the view model
            InitializeViewModel()
        End Using


    End Sub

#End Region 'File

#Region "Save/SaveAs"

    ''' <summary>
    ''' DirtyStateChanged is raised by the OnPropertyChanged override, SetModified, RejectChanges,
    ''' AcceptChanges and Open. One operation can therefore raise it many times.
    ''' </summary>
    Public Event DirtyStateChanged(sender As Object, e As EventArgs)
    Public Event OpenComplete(sender As Object, e As EventArgs)
    Public Event SaveComplete(sender As Object, e As EventArgs)
    Public Event BeforeSave(sender As Object, e As EventArgs)


    ''' <summary>
    ''' Saves the schema and data for the current application. Also archives the current application.
    ''' </summary>
    Public Sub Save(Optional createArchive As Boolean = True)


        ' The order matters. BeforeSave is raised first. A backup is taken only for an existing
        ' application when createArchive is True. AcceptChanges copies the view-model into _Model,
        ' and only then is the model handed to the data service.
        Using logTimer As ExecutionTimer = New ExecutionTimer(_TimingLogger, "Save")
            _Logger.LogInfo("[{name}] called for {filename}", "Save", FileName)

            RaiseEvent BeforeSave(Me, EventArgs.Empty)
            ' If Archive throws, the method exits before AcceptChanges, so no state has changed
            ' yet.
            If Not IsNew AndAlso createArchive Then Archive("Save")


            'Save application to the backend.
            Try
                AcceptChanges() 'fires PropertyChanged("Version") and DirtyStateChanged()
                AdminViewModel.Instance.DataService.SaveApplication(_Model)

                SetOld() ' set the status to old because the application has been saved.
                RaiseEvent SaveComplete(Me, EventArgs.Empty)
            Catch ex As Exception
                'Rollback the version number in the view-model
                ResetFieldsChangeStateFromCache()
                ' AcceptChanges has already cleared every change flag. The cached fields are
                ' marked changed again and the application itself is marked changed, so IsChanged
                ' is True and the save can be retried.
                SetChanged()

                ' Version's Friend setter raises nothing, so this resync is silent. FileName
                ' raises notifications only if the model's value differs from the current one.
                Version = _Model.Version
                FileName = _Model.FileName

                ' Throw without an argument rethrows the original exception with its stack trace.
                Throw
            End Try

        End Using
    End Sub

    ''' <summary>
    ''' Follows Save step by step. The token reaches only AsyncSaveApplication, so BeforeSave,
    ''' archiving and AcceptChanges still run when cancellation was already requested.
    ''' </summary>
    Public Async Function SaveAsync(Optional createArchive As Boolean = True, Optional token As Threading.CancellationToken = Nothing) As Task
        Using logTimer As ExecutionTimer = New ExecutionTimer(_TimingLogger, "SaveAsync")
            _Logger.LogInfo("[{name}] called for {filename}", "SaveAsync", FileName)

            RaiseEvent BeforeSave(Me, EventArgs.Empty)
            If Not IsNew AndAlso createArchive Then Archive("Save")


            'Save application to the backend.
            Try
                AcceptChanges() 'fires PropertyChanged("Version") and DirtyStateChanged()
                ' ConfigureAwait(True) resumes on the captured synchronization context. SetOld,
                ' SaveComplete and the rollback in Catch therefore run on the caller's context
                ' instead of a thread-pool thread.
                Await AdminViewModel.Instance.DataService.AsyncSaveApplication(_Model, token).ConfigureAwait(True)

                SetOld() ' set the status to old because the application has been saved.
                RaiseEvent SaveComplete(Me, EventArgs.Empty)
            Catch ex As Exception
                'Rollback the version number in the view-model
                ResetFieldsChangeStateFromCache()
                SetChanged()

                Version = _Model.Version
                FileName = _Model.FileName

                Throw
            End Try

        End Using

    End Function

    ''' <summary>
    ''' Saves the schema and data for the current application into a new file.
    ''' </summary>
    ''' <param name="filename">The location where the file will be saved at.</param>
    ''' <param name="saveViews">Indicates to clone the views.</param>
    ''' <param name="saveLogs">Indicates to clone the logs.</param>
    ''' <param name="saveScript">Indicates to clone the script.</param>
    ''' <param name="saveData">Indicates to clone the qwd file.</param>
    ''' <param name="overwrite">When set to true will overwrite existing files without asking.</param>
    Public Sub Clone(filename As String, Optional saveViews As Boolean = True, Optional saveLogs As Boolean = True, Optional saveScript As Boolean = True, Optional saveData As Boolean = True, Optional overwrite As Boolean = False)


        ' AcceptChanges runs first so the clone includes current edits, and the clone keeps the
        ' current title. Afterwards this view-model points at the clone's file, so later saves go
        ' to the new location.
        Using logTimer As ExecutionTimer = New ExecutionTimer(_TimingLogger, "Clone")
            _Logger.LogInfo("[{name}] called for {filename}", "Clone", filename)

            AcceptChanges()

            'Save application to the backend.
            AdminViewModel.Instance.DataService.CloneApplication(_Model, _
                                                              filename, _
                                                              _Model.Title, _
                                                              saveViews, _
                                                              saveLogs, _
                                                              saveScript, _
                                                              saveData, _
                                                              overwrite)

            ' FileName switches only after CloneApplication returns, so an exception leaves it at
            ' the original path.
            Me.FileName = filename

        End Using
    End Sub


    ''' <summary>
    ''' Saves the schema and data for the current application an a new file.
    ''' </summary>
    ''' <param name="filename">The location where the file will be saved at.</param>
    ''' <param name="title">The title for the application.</param>
    ''' <param name="moveMode">When set to true indicates a move otherwise a copy.</param>
    ''' <param name="saveViews">Indicates to copy or move the views.</param>
    ''' <param name="saveLogs">Indicates to copy or move the logs.</param>
    ''' <param name="saveScript">Indicates to copy or move the script.</param>
    ''' <param name="saveData">Indicates to copy or move the qwd file.</param>
    Public Sub SaveAs(filename As String, title As String, moveMode As Boolean, saveViews As Boolean, saveLogs As Boolean, saveScript As Boolean, saveData As Boolean)
        ' The move flag, title and the four save flags go straight to the data service. This
        ' method only accepts changes beforehand and switches FileName afterwards; the
        ' view-model's Title is not assigned here.
        Using logTimer As ExecutionTimer = New ExecutionTimer(_TimingLogger, "SaveAs")
            _Logger.LogInfo("[{name}] called for {filename}", "SaveAs", filename)
            AcceptChanges()

            'Save application to the backend.
            AdminViewModel.Instance.DataService.SaveApplicationAs(_Model, _
                                                               filename, _
                                                               moveMode, _
                                                               title, _
                                                               saveViews, _
                                                               saveLogs, _
                                                               saveScript, _
                                                               saveData)

            Me.FileName = filename 'this will trigger the property changed and notify the main window to update the title.
        End Using

    End Sub

    ''' <summary>
    ''' Goes through the LogFile setter, so the path derived with a .LOG extension is stored
    ''' relative to FileName. It raises notifications only when the result differs from the stored
    ''' value.
    ''' </summary>
    Private Sub UpdateLogFile(filename As String)
        LogFile = Utils.ChangeFileExtension(filename, ".LOG")
    End Sub

    ''' <summary>
    ''' On failure the cached field flags and the application change flag are restored. FileName
    ''' stays at the original path because it is assigned only after the awaited call completes.
    ''' </summary>
    Public Async Function SaveAsAsync(filename As String, title As String, moveMode As Boolean, saveViews As Boolean, saveLogs As Boolean, saveScript As Boolean, saveData As Boolean, Optional token As Threading.CancellationToken = Nothing) As Task
        Using logTimer As ExecutionTimer = New ExecutionTimer(_TimingLogger, "SaveAsAsync")
            _Logger.LogInfo("[{name}] called for {filename}", "SaveAsAsync", filename)

            Try
                AcceptChanges()


                'Save application to the backend.
                Await AdminViewModel.Instance.DataService.AsyncSaveApplicationAs(_Model, _
                                                                   filename, _
                                                                   moveMode, _
                                                                   title, _
                                                                   saveViews, _
                                                                   saveLogs, _
                                                                   saveScript, _
                                                                   saveData, _
                                                                   token).ConfigureAwait(True)

                Me.FileName = filename 'this will trigger the property changed and notify the main window to update the title.
            Catch ex As Exception
                ResetFieldsChangeStateFromCache()
                SetChanged()

                Throw
            End Try

        End Using
    End Function


    ''' <summary>
    ''' Saves only the schema through the data service, with no archive and no BeforeSave or
    ''' SaveComplete events. The log file path is refreshed from FileName first so that
    ''' AcceptChanges copies it into the model.
    ''' </summary>
    Public Sub SaveSchema()

        Try
            UpdateLogFile(FileName)
            AcceptChanges() 'fires PropertyChanged("Version")

            'Save application to data source.
            AdminViewModel.Instance.DataService.SaveApplicationSchema(_Model)

        Catch ex As Exception
            'Rollback the version number in the view-model
            ResetFieldsChangeStateFromCache()
            SetChanged()

            Version = _Model.Version
            FileName = _Model.FileName

            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Same steps and rollback as SaveSchema, with a timing block and a token passed to the
    ''' data-service call.
    ''' </summary>
    Public Async Function SaveSchemaAsync(Optional token As Threading.CancellationToken = Nothing) As Task
        Using logTimer As ExecutionTimer = New ExecutionTimer(_TimingLogger, "SaveSchemaAsync")

            Try
                UpdateLogFile(FileName)
                AcceptChanges() 'fires PropertyChanged("Version")

                'Save application to data source.
                Await AdminViewModel.Instance.DataService.AsyncSaveApplicationSchema(_Model, token).ConfigureAwait(True)

            Catch ex As Exception
                'Rollback the version number in the view-model
                ResetFieldsChangeStateFromCache()
                SetChanged()

                Version = _Model.Version
                FileName = _Model.FileName

                Throw
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Saves the schema for the current schema into a new file.
    ''' </summary>
    ''' <param name="filename">The location where the file will be saved at.</param>
    Public Sub SaveSchemaAs(filename As String)

        ' The log file is derived from the current FileName, before FileName switches to the new
        ' path. The model handed to SaveApplicationSchemaAs therefore carries the log name of the
        ' present file.
        UpdateLogFile(Me.FileName)
        AcceptChanges() 'fires PropertyChanged("Version")

        'Save application to data source.
        AdminViewModel.Instance.DataService.SaveApplicationSchemaAs(_Model, filename)
        Me.FileName = filename 'this will trigger the property changed and notify the main window to update the title.

    End Sub

    ''' <summary>
    ''' Async form of SaveSchemaAs; its timing entry is recorded under the label 'SaveAsync'.
    ''' </summary>
    Public Async Function SaveSchemaAsAsync(filename As String, Optional token As Threading.CancellationToken = Nothing) As Task
        Using logTimer As ExecutionTimer = New ExecutionTimer(_TimingLogger, "SaveAsync")

            UpdateLogFile(Me.FileName)
            AcceptChanges() 'fires PropertyChanged("Version")

            'Save application to data source.
            Await AdminViewModel.Instance.DataService.AsyncSaveApplicationSchemaAs(_Model, filename, token).ConfigureAwait(True)
            Me.FileName = filename 'this will trigger the property changed and notify the main window to update the title.

        End Using
    End Function

#End Region 'Save/SaveAs

#Region "Close"

    ''' <summary>
    ''' Closing reads True only while AdminViewModel removes this application. Code reached during
    ''' that removal can read it to tell a close apart from other changes.
    ''' </summary>
    Public Sub Close()
        Using logTimer As ExecutionTimer = New ExecutionTimer(_TimingLogger, "Close")
            _closing = True
            AdminViewModel.Instance.RemoveApplication(Me)
            _closing = False
        End Using
    End Sub

    Private _closing As Boolean
    <Browsable(False)>
    Public ReadOnly Property Closing As Boolean
        Get
            Return _closing
        End Get
    End Property

#End Region 'Close

    ''' <summary>
    ''' Returns the live model rather than a copy. It reflects view-model edits only after
    ''' AcceptChanges has run.
    ''' </summary>
    Public Function GetModel() As ApplicationSchemaModel

        Return _Model

    End Function

#Region "File Properties"

    ''' <summary>
    ''' Path of the data file beside the application, derived from FileName by
    ''' ModelUtils.ChangeQWExtension with '.QWD'.
    ''' </summary>
    Friend ReadOnly Property DataFile As String
        Get

            Return ModelUtils.ChangeQWExtension(FileName, ".QWD")
        End Get
    End Property

    ''' <summary>
    ''' Path.ChangeExtension replaces only the last extension, so 'Line.QWS' gives 'Line.LOK'.
    ''' </summary>
    Friend ReadOnly Property LockFile As String
        Get

            Return Path.ChangeExtension(FileName, ".LOK")
        End Get
    End Property

    Private _isDeleted As Boolean ' keep track of the deletion of the application (i.e. application file does not exist)

    ''' <summary>
    ''' The setter skips OnPropertyChanging, so path changes record no undo unit. The notification
    ''' still raises DirtyStateChanged through the OnPropertyChanged override.
    ''' </summary>
    Public Property FileName As String
        Get
            Return _FileName
        End Get
        Set(value As String)
            If _FileName = value Then Return
            _FileName = value
            OnPropertyChanged("FileName")
        End Set
    End Property
    Private _FileName As String

    Private _Errors As Dictionary(Of String, String)
    ''' <summary>
    ''' False from construction and after Invalidate. Only a Validate call that reaches its last
    ''' line sets it True; property edits do not reset it.
    ''' </summary>
    Private _IsValid As Boolean
    <Browsable(False)>
    Public ReadOnly Property IsValid As Boolean
        Get
            Return _IsValid
        End Get
    End Property

    ''' <summary>
    ''' A blank or whitespace FileName yields an empty string instead of calling ModelUtils.
    ''' </summary>
    Public ReadOnly Property FilePath As String
        Get
            If Not String.IsNullOrWhiteSpace(FileName) Then
                Return ModelUtils.GetDirectoryNameOrRoot(FileName)
            End If

            Return ""
        End Get
    End Property


#End Region

#Region "General"

    ''' <summary>
    ''' VB string '=' treats Nothing and an empty string as equal, so switching between the two
    ''' raises no events.
    ''' </summary>
    <CategoryDisplayOrder("General", 13, 0), _
    ResDisplayName("TemplateTitleDisplayName"), _
    DefaultValue("Untitled Application"), _
    ResDescription("TemplateTitleDescription"), HelpContext("TemplateTitle")>
    Public Property Title As String
        Get
            Return _Title
        End Get
        Set(value As String)
            If _Title = value Then Return
            OnPropertyChanging("Title")
            _Title = value
            OnPropertyChanged("Title")
        End Set
    End Property
    Private _Title As String

    <CategoryDisplayOrder("General", 13, 0), _
    ResDisplayName("TemplateHelpFileDisplayName"), _
    ResDescription("TemplateHelpFileDescription"), HelpContext("TemplateHelpFile"), _
    DefaultValue(""), Editor(GetType(HelpFileEditor), GetType(UITypeEditor))>
    Public Property HelpFile As String
        Get
            Return _HelpFile
        End Get
        Set(value As String)
            ' The path is made relative to FileName before the comparison. Assigning the absolute
            ' form of the current relative value is therefore not a change. Empty or Nothing is
            ' stored as given.
            If Not String.IsNullOrEmpty(value) Then value = ModelUtils.PathRelative(FileName, value)
            If _HelpFile = value Then Return
            OnPropertyChanging("HelpFile")
            _HelpFile = value
            OnPropertyChanged("HelpFile")
        End Set
    End Property
    Private _HelpFile As String

    ''' <summary>
    ''' Holds a variable number. UpdatePointers remaps it whenever fields are renumbered, so it
    ''' keeps pointing at the same field.
    ''' </summary>
    <CategoryDisplayOrder("General", 13, 1), _
    ResDisplayName("TemplateLockVarDisplayName"), _
    DefaultValue(0), ResDescription("TemplateLockVarDescription"), HelpContext("TemplateLockVar"), _
    TypeConverter(GetType(FieldMemberTypeConverter))>
    Public Property LockVar As Integer
        Get
            Return _LockVar
        End Get
        Set(value As Integer)
            If _LockVar = value Then Return
            OnPropertyChanging("LockVar")
            _LockVar = value
            OnPropertyChanged("LockVar")
        End Set
    End Property
    Private _LockVar As Integer

    ''' <summary>
    ''' Validate accepts -1 and above and rejects anything lower.
    ''' </summary>
    <CategoryDisplayOrder("General", 13, 2), _
    ResDisplayName("TemplateHistoryDisplayName"), _
    ResDescription("TemplateHistoryDescription"), DefaultValue(100), _
    HelpContext("TemplateHistory")>
    Public Property History As Integer
        Get
            Return _History
        End Get
        Set(value As Integer)
            If _History = value Then Return
            OnPropertyChanging("History")
            _History = value
            OnPropertyChanged("History")
        End Set
    End Property
    Private _History As Integer

    ''' <summary>
    ''' Nullable.Equals is used because '=' on nullable integers yields Nothing when either side is
    ''' Nothing. The early return would then be skipped, and assigning Nothing over Nothing would
    ''' record a change.
    ''' </summary>
    <CategoryDisplayOrder("General", 13, 5),
    ResDisplayName("TemplateRecordIdentifierVariableDisplayName"),
    ResDescription("TemplateRecordIdentifierVariableDescription"),
    HelpContext("TemplateRecordIdentifierVariable"),
    TypeConverter(GetType(FieldMemberTypeConverter)),
    ExcludeFieldNumbers(1, 2)>
    Public Property RecordIdentifierVariable As Integer?
        Get
            Return _RecordIdentifierVariable
        End Get
        Set(value As Integer?)
            If Nullable.Equals(_RecordIdentifierVariable, value) Then Return
            OnPropertyChanging("RecordIdentifierVariable")
            _RecordIdentifierVariable = value
            OnPropertyChanged("RecordIdentifierVariable")
        End Set
    End Property
    Private _RecordIdentifierVariable As Integer?
#End Region 'General

#Region "Chart Screen Options"

    ''' <summary>
    ''' Holds a variable number, or 0 for none. Validate rejects a nonzero value that matches no
    ''' field, and UpdatePointers remaps it when fields move.
    ''' </summary>
    <CategoryDisplayOrder("Chart Screen Options", 12, 3), _
    ResDisplayName("TemplateXAxisDisplayName"), _
    DefaultValue(0), ResDescription("TemplateXAxisDescription"), HelpContext("TemplateXAxis"), _
    TypeConverter(GetType(FieldMemberTypeConverter))>
    Public Property XAxis As Integer
        Get
            Return _XAxis
        End Get
        Set(value As Integer)
            If _XAxis = value Then Return
            OnPropertyChanging("XAxis")
            _XAxis = value
            OnPropertyChanged("XAxis")
        End Set
    End Property
    Private _XAxis As Integer

    ''' <summary>
    ''' Like XAxis, Annotate1 and Annotate2 are variable numbers that Validate checks and
    ''' UpdatePointers remaps, with 0 meaning unset.
    ''' </summary>
    <CategoryDisplayOrder("Chart Screen Options", 12, 4), _
    ResDisplayName("TemplateAnnotation1DisplayName"), _
    DefaultValue(0), ResDescription("TemplateAnnotation1Description"), HelpContext("TemplateAnnotation1"), _
    TypeConverter(GetType(FieldMemberTypeConverter))>
    Public Property Annotate1 As Integer
        Get
            Return _Annotate1
        End Get
        Set(value As Integer)
            If _Annotate1 = value Then Return
            OnPropertyChanging("Annotate1")
            _Annotate1 = value
            OnPropertyChanged("Annotate1")
        End Set
    End Property
    Private _Annotate1 As Integer

    <CategoryDisplayOrder("Chart Screen Options", 12, 5), _
    ResDisplayName("TemplateAnnotation2DisplayName"), _
    DefaultValue(0), ResDescription("TemplateAnnotation2Description"), HelpContext("TemplateAnnotation2"), _
    TypeConverter(GetType(FieldMemberTypeConverter))>
    Public Property Annotate2 As Integer
        Get
            Return _Annotate2
        End Get
        Set(value As Integer)
            If _Annotate2 = value Then Return
            OnPropertyChanging("Annotate2")
            _Annotate2 = value
            OnPropertyChanged("Annotate2")
        End Set
    End Property
    Private _Annotate2 As Integer

#End Region 'Chart Screen Options

#Region "Add Screen Options"

    ''' <summary>
    ''' Stored exactly as given. Unlike HelpFile and LogFile, it is not made relative to FileName.
    ''' </summary>
    <CategoryDisplayOrder("Add Screen Options", 11, 6)>
    <ResDisplayName("TemplatePreProcessDisplayName")>
    <ResDescription("TemplatePreProcessDescription")>
    <HelpContext("TemplatePreProcess")>
    <Editor(GetType(BatchFileNameEditor), GetType(UITypeEditor))>
    <DefaultValue("")>
    Public Property PreProcess As String
        Get
            Return _PreProcess
        End Get
        Set(value As String)
            If _PreProcess = value Then Return
            OnPropertyChanging("PreProcess")
            _PreProcess = value
            OnPropertyChanged("PreProcess")
        End Set
    End Property
    Private _PreProcess As String

    ''' <summary>
    ''' Hidden and read-only in the grid, so it is set only by code such as UpdateLogFile and
    ''' CreateNew. Non-empty values are stored relative to FileName.
    ''' </summary>
    <Browsable(False), _
    ResDisplayName("TemplateLogFileDisplayName"), _
    ResDescription("TemplateLogFileDescription"), _
    HelpContext("TemplateLogFile"), [ReadOnly](True), _
    DefaultValue("")>
    Public Property LogFile As String
        Get
            Return _LogFile
        End Get
        Set(value As String)
            If Not String.IsNullOrEmpty(value) Then value = ModelUtils.PathRelative(FileName, value)
            If _LogFile = value Then Return
            OnPropertyChanging("LogFile")
            _LogFile = value
            OnPropertyChanged("LogFile")
        End Set
    End Property
    Private _LogFile As String

    <CategoryDisplayOrder("Integrations", 3, 29),
    ResDisplayName("TemplatePostProcessDisplayName"),
    ResDescription("TemplatePostProcess"),
    HelpContext("TemplatePostProcess"),
    Editor(GetType(BatchFileNameEditor), GetType(UITypeEditor)),
    DefaultValue("")>
    Public Property PostProcess As String
        Get
            Return _PostProcess
        End Get
        Set(value As String)
            If _PostProcess = value Then Return
            OnPropertyChanging("PostProcess")
            _PostProcess = value
            OnPropertyChanged("PostProcess")
        End Set
    End Property
    Private _PostProcess As String


    ''' <summary>
    ''' A variable number that UpdatePointers remaps when fields are renumbered.
    ''' </summary>
    <CategoryDisplayOrder("Data Entry Options", 11, 6)>
    <ResDisplayName("TemplateAutoNumberDisplayName")>
    <DefaultValue(0)>
    <ResDescription("TemplateAutoNumberDescription")>
    <HelpContext("TemplateAutoNumber")>
    <TypeConverter(GetType(NumericFieldMemberTypeConverter))>
    Public Property AutoNumber As Integer
        Get
            Return _AutoNumber
        End Get
        Set(value As Integer)
            If _AutoNumber = value Then Return
            OnPropertyChanging("AutoNumber")
            _AutoNumber = value
            OnPropertyChanged("AutoNumber")
        End Set
    End Property
    Private _AutoNumber As Integer

    ''' <summary>
    ''' The whole flags value is compared, so changing any single flag counts as a change.
    ''' </summary>
    <CategoryDisplayOrder("Security Options", 9, 10)>
    <ResDisplayName("TemplateSecurityLevelDisplayName")>
    <ResDescription("TemplateSecurityLevelDescription")>
    <HelpContext("TemplateSecurityLevel")>
    <Editor(GetType(SecurityTypeEditor), GetType(UITypeEditor)), TypeConverter(GetType(SecurityLevelFlagsEnumEditorTypeConverter))>
    <DefaultValue(SecurityLevelFlags.NoRestrictions)>
    Public Property SecurityLevel As SecurityLevelFlags
        Get
            Return _SecurityLevel
        End Get
        Set(value As SecurityLevelFlags)
            If _SecurityLevel = value Then Return
            OnPropertyChanging("SecurityLevel")
            _SecurityLevel = value
            OnPropertyChanged("SecurityLevel")
        End Set
    End Property
    Private _SecurityLevel As SecurityLevelFlags

    <CategoryDisplayOrder("Security Options", 9, 11)>
    <ResDisplayName("TemplateSecurityFieldDisplayName")>
    <DefaultValue(0)>
    <ResDescription("TemplateSecurityFieldDescription")>
    <HelpContext("TemplateSecurityField")>
    <TypeConverter(GetType(FieldMemberTypeConverter))>
    Public Property SecurityField As Integer
        Get
            Return _SecurityField
        End Get
        Set(value As Integer)
            If _SecurityField = value Then Return
            OnPropertyChanging("SecurityField")
            _SecurityField = value
            OnPropertyChanged("SecurityField")
        End Set
    End Property
    Private _SecurityField As Integer


    ''' <summary>
    ''' Nothing is a third state distinct from True and False, and AcceptChanges passes it to the
    ''' model unchanged.
    ''' </summary>
    <CategoryDisplayOrder("Data Entry Options", 11, 7)>
    <ResDisplayName("TemplateCellEditModeDisplayName")>
    <ResDescription("TemplateCellEditModeDescription")>
    <HelpContext("TemplateCellEditMode")>
    <TypeConverter(GetType(NullableBooleanDisplayConverter))>
    Public Property CellEditMode As Boolean?
        Get
            Return _CellEditMode
        End Get
        Set(value As Boolean?)
            If Nullable.Equals(_CellEditMode, value) Then Return
            OnPropertyChanging("CellEditMode")
            _CellEditMode = value
            OnPropertyChanged("CellEditMode")
        End Set
    End Property
    Private _CellEditMode As Boolean?

    <CategoryDisplayOrder("Data Entry Options", 11, 8)>
    <ResDisplayName("TemplateRecalculateAlarmsOnEditDisplayName")>
    <ResDescription("TemplateRecalculateAlarmsOnEditDescription")>
    <HelpContext("TemplateRecalculateAlarmsOnEdit")>
    <TypeConverter(GetType(NullableBooleanDisplayConverter))>
    Public Property RecalculateAlarmsOnEdit As Boolean?
        Get
            Return _RecalculateAlarmsOnEdit
        End Get
        Set(value As Boolean?)
            If Nullable.Equals(_RecalculateAlarmsOnEdit, value) Then Return
            OnPropertyChanging("RecalculateAlarmsOnEdit")
            _RecalculateAlarmsOnEdit = value
            OnPropertyChanged("RecalculateAlarmsOnEdit")
        End Set
    End Property
    Private _RecalculateAlarmsOnEdit As Boolean?

#End Region 'Add Screen Options

#Region "Limit Method Criteria"

    ''' <summary>
    ''' Validate requires a value from 1 to 100 inclusive.
    ''' </summary>
    <CategoryDisplayOrder("Limit Method Criteria", 8, 13), _
    ResDisplayName("TemplateLimitPercentDisplayName"), ResDescription("TemplateLimitPercentDescription"), _
    HelpContext("TemplateLimitPercent"), _
    DefaultValue(20)>
    Public Property LimitPercent As Integer
        Get
            Return _LimitPercent
        End Get
        Set(value As Integer)
            If _LimitPercent = value Then Return
            OnPropertyChanging("LimitPercent")
            _LimitPercent = value
            OnPropertyChanged("LimitPercent")
        End Set
    End Property
    Private _LimitPercent As Integer

    ''' <summary>
    ''' Validate requires 0 &lt;= LimitMin &lt;= LimitMax. For example, 0 and 0 pass, while LimitMin
    ''' 30 with LimitMax 20 fails on LimitMin.
    ''' </summary>
    <CategoryDisplayOrder("Limit Method Criteria", 8, 14), _
    ResDisplayName("TemplateLimitMinDisplayName"), ResDescription("TemplateLimitMinDescription"), _
    HelpContext("TemplateLimitMin"), _
    DefaultValue(20)>
    Public Property LimitMin As Integer
        Get
            Return _LimitMin
        End Get
        Set(value As Integer)
            If _LimitMin = value Then Return
            OnPropertyChanging("LimitMin")
            _LimitMin = value
            OnPropertyChanged("LimitMin")
        End Set
    End Property
    Private _LimitMin As Integer

    <CategoryDisplayOrder("Limit Method Criteria", 8, 15), _
    ResDisplayName("TemplateLimitMaxDisplayName"), ResDescription("TemplateLimitMaxDescription"), _
    HelpContext("TemplateLimitMax"), _
    DefaultValue(100)>
    Public Property LimitMax As Integer
        Get
            Return _LimitMax
        End Get
        Set(value As Integer)
            If _LimitMax = value Then Return
            OnPropertyChanging("LimitMax")
            _LimitMax = value
            OnPropertyChanged("LimitMax")
        End Set
    End Property
    Private _LimitMax As Integer
#End Region 'Limit Method Criteria


#Region "General Datas"


    ''' <summary>
    ''' Appends the key only when no case-sensitive match exists. Unlike the PropertiesMasterList
    ''' setter, it never removes keys from fields.
    ''' </summary>
    Public Sub EnsurePropertyIsInMasterList(masterProperty As String)
        If Not _PropertiesMasterList.Contains(masterProperty) Then
            _PropertiesMasterList.Add(masterProperty)
        End If
    End Sub

    <Browsable(False)>
    Public Property CancelCloseAfterSave As Boolean = False

    ''' <summary>
    ''' The getter returns a copy, so editing the returned list changes nothing. Use
    ''' EnsurePropertyIsInMasterList, or assign the edited list back.
    ''' </summary>
    <Browsable(False)>
    Public Property PropertiesMasterList As List(Of String)
        Get
            If _PropertiesMasterList Is Nothing Then
                _PropertiesMasterList = New List(Of String)
            End If

            Return _PropertiesMasterList.ToList
        End Get

        Set(value As List(Of String))


            ' Nothing becomes the default pair, and XREF and CATEGORY are appended when missing,
            ' so they can never be dropped. A caller's list that lacks them is modified in place
            ' before it is copied.
            If value Is Nothing Then
                value = New List(Of String) From {"XREF", "CATEGORY"}

            End If

            If Not value.Contains("XREF") Then
                value.Add("XREF")
            End If

            If Not value.Contains("CATEGORY") Then
                value.Add("CATEGORY")
            End If

            ' Keys in the current list but absent from the new one are stripped from every field.
            ' For example, with current {XREF, CATEGORY, Color} and new {XREF, Size}, CATEGORY is
            ' appended and the difference is {Color}. Each field loses 'Color', while 'Size' only
            ' joins the list.
            Dim diffList = _PropertiesMasterList.Except(value).ToList

            If diffList.Count > 0 Then
                For Each f In _Fields
                    Dim removedKeys As New HashSet(Of String)(diffList)
                    ' Each field is given a new dictionary rather than having keys removed in
                    ' place, so every field's Properties setter runs once.
                    f.Properties = (From kv In f.Properties
                                    Where Not removedKeys.Contains(kv.Key)).ToDictionary(Function(kv) kv.Key, Function(kv) kv.Value)

                Next

            End If

            ' A copy is stored, so later changes to the caller's list do not reach the master
            ' list.
            _PropertiesMasterList = value.ToList

        End Set
    End Property

#End Region

#Region "Event Information - Trieto Chart"

    ''' <summary>
    ''' AttrUnits, AttrWeight, AttrDowntime and AttrNormal hold variable numbers that UpdatePointers
    ''' remaps; their Desc companions are plain text.
    ''' </summary>
    <CategoryDisplayOrder("Event Information - Trieto Chart", 7, 16),
        ResDisplayName("TemplateAttrUnitsDisplayName"),
        DefaultValue(0),
        ResDescription("TemplateAttrUnitsDescription"),
        HelpContext("TemplateAttrUnits"),
        TypeConverter(GetType(NumericFieldMemberTypeConverter))>
    Public Property AttrUnits As Integer
        Get
            Return _AttrUnits
        End Get
        Set(value As Integer)
            If _AttrUnits = value Then Return
            OnPropertyChanging("AttrUnits")
            _AttrUnits = value
            OnPropertyChanged("AttrUnits")
        End Set
    End Property
    Private _AttrUnits As Integer

    <CategoryDisplayOrder("Event Information - Trieto Chart", 7, 17),
        ResDisplayName("TemplateAttrUnitsDescDisplayName"),
        ResDescription("TemplateAttrUnitsTextDescription"),
        HelpContext("TemplateAttrUnitsDesc"),
        DefaultValue("")>
    Public Property AttrUnitsDesc As String
        Get
            Return _AttrUnitsDesc
        End Get
        Set(value As String)
            If _AttrUnitsDesc = value Then Return
            OnPropertyChanging("AttrUnitsDesc")
            _AttrUnitsDesc = value
            OnPropertyChanged("AttrUnitsDesc")
        End Set
    End Property
    Private _AttrUnitsDesc As String

    <CategoryDisplayOrder("Event Information - Trieto Chart", 7, 18),
        ResDisplayName("TemplateAttrFreqDescDisplayName"),
        ResDescription("TemplateAttrFreqTextDescription"),
        HelpContext("TemplateAttrFreqDesc"),
        DefaultValue("")>
    Public Property AttrFreqDesc As String
        Get
            Return _AttrFreqDesc
        End Get
        Set(value As String)
            If _AttrFreqDesc = value Then Return
            OnPropertyChanging("AttrFreqDesc")
            _AttrFreqDesc = value
            OnPropertyChanged("AttrFreqDesc")
        End Set
    End Property
    Private _AttrFreqDesc As String

    <CategoryDisplayOrder("Event Information - Trieto Chart", 7, 19),
        ResDisplayName("TemplateAttrWeightDisplayName"),
        ResDescription("TemplateAttrWeightDescription"),
        HelpContext("TemplateAttrWeight"),
        DefaultValue(0),
        TypeConverter(GetType(NumericFieldMemberTypeConverter))>
    Public Property AttrWeight As Integer
        Get
            Return _AttrWeight
        End Get
        Set(value As Integer)
            If _AttrWeight = value Then Return
            OnPropertyChanging("AttrWeight")
            _AttrWeight = value
            OnPropertyChanged("AttrWeight")
        End Set
    End Property
    Private _AttrWeight As Integer

    <CategoryDisplayOrder("Event Information - Trieto Chart", 7, 20),
        ResDisplayName("TemplateAttrWeightDescDisplayName"),
        ResDescription("TemplateAttrWeightTextDescription"),
        HelpContext("TemplateAttrWeightDesc"),
        DefaultValue("")>
    Public Property AttrWeightDesc As String
        Get
            Return _AttrWeightDesc
        End Get
        Set(value As String)
            If _AttrWeightDesc = value Then Return
            OnPropertyChanging("AttrWeightDesc")
            _AttrWeightDesc = value
            OnPropertyChanged("AttrWeightDesc")
        End Set
    End Property
    Private _AttrWeightDesc As String

#End Region 'Event Information - Trieto Chart

#Region "Event Information - Scheduled Downtime"

    <CategoryDisplayOrder("Event Information - Scheduled Downtime", 6, 21),
        ResDisplayName("TemplateAttrDowntimeDisplayName"),
        ResDescription("TemplateAttrDowntimeDescription"),
        HelpContext("TemplateAttrDowntime"),
        DefaultValue(0),
        TypeConverter(GetType(NumericFieldMemberTypeConverter))>
    Public Property AttrDowntime As Integer
        Get
            Return _AttrDowntime
        End Get
        Set(value As Integer)
            If _AttrDowntime = value Then Return
            OnPropertyChanging("AttrDowntime")
            _AttrDowntime = value
            OnPropertyChanged("AttrDowntime")
        End Set
    End Property
    Private _AttrDowntime As Integer

#End Region 'Event Information - Scheduled Downtime

#Region "Event Information - Normalized Data Settings"

    <CategoryDisplayOrder("Event Information - Normalized Data Settings", 5, 22),
        ResDisplayName("TemplateAttrNormalDisplayName"),
        ResDescription("TemplateAttrNormalDescription"),
        HelpContext("TemplateAttrNormal"),
        DefaultValue(0),
        TypeConverter(GetType(NumericFieldMemberTypeConverter))>
    Public Property AttrNormal As Integer
        Get
            Return _AttrNormal
        End Get
        Set(value As Integer)
            If _AttrNormal = value Then Return
            OnPropertyChanging("AttrNormal")
            _AttrNormal = value
            OnPropertyChanged("AttrNormal")
        End Set
    End Property
    Private _AttrNormal As Integer

    <CategoryDisplayOrder("Event Information - Normalized Data Settings", 5, 23),
        ResDisplayName("TemplateAttrNormalDescDisplayName"),
        ResDescription("TemplateAttrNormalTextDescription"),
        HelpContext("TemplateAttrNormalDesc"),
        DefaultValue("")>
    Public Property AttrNormalDesc As String
        Get
            Return _AttrNormalDesc
        End Get
        Set(value As String)
            If _AttrNormalDesc = value Then Return
            OnPropertyChanging("AttrNormalDesc")
            _AttrNormalDesc = value
            OnPropertyChanged("AttrNormalDesc")
        End Set
    End Property
    Private _AttrNormalDesc As String

#End Region 'Event Information - Normalized Data Settings

#Region "Event Information - Interval Chart Settings"

    ''' <summary>
    ''' For any nonzero value, Validate requires 24 Mod value to be 0. 6 passes, 5 fails with
    ''' remainder 4, and 1.5 passes because Mod works on Doubles.
    ''' </summary>
    <CategoryDisplayOrder("Event Information - Interval Chart Settings", 4, 24),
        ResDisplayName("TemplateAttrIntervalDisplayName"),
        ResDescription("TemplateAttrIntervalDescription"),
        HelpContext("TemplateAttrInterval"),
        DefaultValue(0F)>
    Public Property AttrInterval As Double
        Get
            Return _AttrInterval
        End Get
        Set(value As Double)
            If _AttrInterval = value Then Return
            OnPropertyChanging("AttrInterval")
            _AttrInterval = value
            OnPropertyChanged("AttrInterval")
        End Set
    End Property
    Private _AttrInterval As Double


    ''' <summary>
    ''' Validate resets unparseable text to '00:00' and rejects durations above 23:59:59. Empty or
    ''' Nothing is left untouched.
    ''' </summary>
    <CategoryDisplayOrder("Event Information - Interval Chart Settings", 4, 25),
        ResDisplayName("TemplateAttrIntervalTimeDisplayName"),
        ResDescription("TemplateAttrIntervalTimeDescription"),
        HelpContext("TemplateAttrIntervalTime"),
        DefaultValue("00:00")>
    Public Property AttrIntervalTime As String
        Get
            Return _AttrIntervalTime
        End Get
        Set(value As String)
            If _AttrIntervalTime = value Then Return
            OnPropertyChanging("AttrIntervalTime")
            _AttrIntervalTime = value
            OnPropertyChanged("AttrIntervalTime")
        End Set
    End Property
    Private _AttrIntervalTime As String


    <CategoryDisplayOrder("Event Information - Interval Chart Settings", 4, 26),
        ResDisplayName("TemplateAttrIntervalDescDisplayName"),
        ResDescription("TemplateAttrIntervalTextDescription"),
        HelpContext("TemplateAttrIntervalDesc"),
        DefaultValue("")>
    Public Property AttrIntervalDesc As String
        Get
            Return _AttrIntervalDesc
        End Get
        Set(value As String)
            If _AttrIntervalDesc = value Then Return
            OnPropertyChanging("AttrIntervalDesc")
            _AttrIntervalDesc = value
            OnPropertyChanged("AttrIntervalDesc")
        End Set
    End Property
    Private _AttrIntervalDesc As String

#End Region 'Event Information - Interval Chart Settings

#Region "Integrations"

    ''' <summary>
    ''' ConnectionString and CommandText are stored as given and copied into the model by
    ''' AcceptChanges; no validation is applied to them here.
    ''' </summary>
    <CategoryDisplayOrder("Integrations", 3, 27),
        ResDisplayName("TemplateConnectionStringDisplayName"),
        ResDescription("TemplateConnectionStringDescription"),
        HelpContext("TemplateConnectionString"),
        Editor(GetType(ConnectionStringEditor), GetType(UITypeEditor)),
        DefaultValue("")>
    Public Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
        Set(value As String)
            If _ConnectionString = value Then Return
            OnPropertyChanging("ConnectionString")
            _ConnectionString = value
            OnPropertyChanged("ConnectionString")
        End Set
    End Property
    Private _ConnectionString As String

    <CategoryDisplayOrder("Integrations", 3, 28),
        ResDisplayName("TemplateCommandTextDisplayName"),
        ResDescription("TemplateCommandTextDescription"),
        HelpContext("TemplateCommandText"),
        Editor(GetType(StringEditor), GetType(UITypeEditor)),
        DefaultValue("")>
    Public Property CommandText As String
        Get
            Return _CommandText
        End Get
        Set(value As String)
            If _CommandText = value Then Return
            OnPropertyChanging("CommandText")
            _CommandText = value
            OnPropertyChanged("CommandText")
        End Set
    End Property
    Private _CommandText As String

#End Region 'Integrations

#Region "Misc Read-Only"

    ''' <summary>
    ''' The whole flags value is compared, so changing any single screen flag counts as a change.
    ''' </summary>
    <CategoryDisplayOrder("General", 13, 4),
    ResDisplayName("TemplateScreensDisplayName"),
    ResDescription("TemplateScreensDescription"),
    HelpContext("TemplateScreens"),
    Editor(GetType(ScreensTypeEditor), GetType(UITypeEditor)),
    TypeConverter(GetType(EnumEditorTypeConverter)),
    DefaultValue(0)>
    Public Property Screens As ApplicationScreenFlags
        Get
            Return _Screens
        End Get
        Set(value As ApplicationScreenFlags)
            If _Screens = value Then Return
            OnPropertyChanging("Screens")
            _Screens = value
            OnPropertyChanged("Screens")
        End Set
    End Property
    Private _Screens As ApplicationScreenFlags


    ''' <summary>
    ''' Copied from and back to the model without validation.
    ''' </summary>
    Public Property DatabaseType As Integer
        Get
            Return _DatabaseType
        End Get
        Set(value As Integer)
            If _DatabaseType = value Then Return
            OnPropertyChanging("DatabaseType")
            _DatabaseType = value
            OnPropertyChanged("DatabaseType")
        End Set
    End Property
    Private _DatabaseType As Integer

    ''' <summary>
    ''' Import sets it to -1 through the model. The setter skips OnPropertyChanging, so no undo unit
    ''' is recorded.
    ''' </summary>
    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            If _ID = value Then Return
            _ID = value
            OnPropertyChanged("ID")
        End Set
    End Property
    Private _ID As Integer

    'Only exposed for the application template
    <CategoryDisplayOrder("General", 13, -1),
        ResDisplayName("TemplateVersionDisplayName"),
        ResDescription("TemplateVersionDescription"),
        HelpContext("TemplateVersion")>
    Public ReadOnly Property TemplateVersion As String
        Get
            ' Formats with four decimals using the current culture, so a Version of 6.0 reads
            ' '6.0000' where the separator is a dot.
            Return Version.ToString("0.0000")
        End Get
    End Property

    Private _Version As Double
    ''' <summary>
    ''' The Friend setter assigns without notification. AcceptChanges raises
    ''' PropertyChanged("Version") itself.
    ''' </summary>
    <Browsable(False)>
    Public Property Version As Double
        Get
            Return _Version
        End Get
        Friend Set(value As Double)
            _Version = value
        End Set
    End Property

    ''' <summary>
    ''' Fix truncates toward zero, so 6.25 gives 6 and a MinorVersion of 0.25. Because MinorVersion
    ''' is a Double subtraction, it can carry binary rounding; 6.1 gives about 0.0999999.
    ''' </summary>
    Friend ReadOnly Property MajorVersion As Integer
        Get
            Return CInt(Fix(Version))
        End Get
    End Property
    Friend ReadOnly Property MinorVersion As Double
        Get
            Return Version - MajorVersion
        End Get
    End Property

    ''' <summary>
    ''' Path.GetFileName keeps the file name and extension and drops the directory; it returns
    ''' Nothing when FileName is Nothing.
    ''' </summary>
    <CategoryDisplayOrder("General", 13, -2),
     ResDisplayName("TemplateFileDisplayName"),
     ResDescription("TemplateFileDescription"),
     HelpContext("TemplateFileName")>
    Public ReadOnly Property Name As String
        Get
            Return Path.GetFileName(_FileName)
        End Get
    End Property

    Private _ScriptModel As ScriptViewModel
    ''' <summary>
    ''' Created on first read and then cached. An existing application loads its script from the QWX
    ''' path derived from FileName; a new one starts with an empty file name. Either way SetOld
    ''' marks the script as not new. Later FileName changes do not reload it.
    ''' </summary>
    Public Property Script As ScriptViewModel
        Get
            If _ScriptModel Is Nothing Then
                _ScriptModel = New ScriptViewModel

                If Not IsNew Then
                    _ScriptModel.FileName = ModelUtils.ChangeQWExtension(FileName, "QWX")
                    _ScriptModel.LoadScript()
                Else
                    _ScriptModel.FileName = ""
                End If

                _ScriptModel.SetOld()


            End If

            Return _ScriptModel
        End Get
        Set(value As ScriptViewModel)
            _ScriptModel = value
        End Set
    End Property
    ''' <summary>
    ''' The change log (QWL) and message log (QWM) paths are derived from FileName.
    ''' ChangeLogFileName and MessageLogFileName return the same paths relative to FileName.
    ''' </summary>
    Public Function GetChangeLogAbosultePath() As String
        Return ModelUtils.ChangeQWExtension(FileName, "QWL")
    End Function

    Public Function GetMessageLogAbosultePath() As String
        Return ModelUtils.ChangeQWExtension(FileName, "QWM")
    End Function

    <Browsable(False)>
    Public ReadOnly Property ChangeLogFileName As String
        Get
            ' Returns an empty string when no file name is set, instead of passing it to
            ' ModelUtils.
            If String.IsNullOrEmpty(_FileName) Then Return ""
            Return ModelUtils.PathRelative(FileName, GetChangeLogAbosultePath)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property MessageLogFileName As String
        Get
            If String.IsNullOrEmpty(_FileName) Then Return ""
            Return ModelUtils.PathRelative(FileName, GetMessageLogAbosultePath)
        End Get
    End Property

    'OPEN:This property has been modified to have Friend access it is required by the serialization
    Friend Property UserName As String
        Get
            Return _UserName
        End Get
        Set(value As String)
            _UserName = value
        End Set
    End Property
    ''' <summary>
    ''' Copied into the model by AcceptChanges; its setter raises no notification.
    ''' </summary>
    Private _UserName As String

    ''' <summary>
    ''' Loaded from the model and read-only; nothing in this class changes it.
    ''' </summary>
    Public ReadOnly Property RecordLength As Integer
        Get
            Return _RecordLength
        End Get
    End Property
    Private _RecordLength As Integer

    <Browsable(False)>
    Public ReadOnly Property FirstDateTime As Date
        Get
            Return _FirstDateTime
        End Get
    End Property
    Private _FirstDateTime As Date

    <Browsable(False)>
    Public ReadOnly Property LastDateTime As Date
        Get
            Return _LastDateTime
        End Get
    End Property
    Private _LastDateTime As Date

#End Region 'Misc Read-Only

#Region "View Models"

    ''' <summary>
    ''' Order carries meaning, because a field's position determines its VariableNumber and list
    ''' events renumber the fields. AddFields and InsertFields assign numbers to incoming fields
    ''' before they enter the list.
    ''' </summary>
    Public ReadOnly Property Fields As BindingListEx(Of FieldViewModel)
        Get
            Return _Fields
        End Get
    End Property
    Private _Fields As BindingListEx(Of FieldViewModel)

    Public ReadOnly Property Rules As BindingListEx(Of RuleViewModel)
        Get
            Return _Rules
        End Get
    End Property
    Private _Rules As BindingListEx(Of RuleViewModel)
    ''' <summary>
    ''' Exposes the _Views list under the StoredQueries name.
    ''' </summary>
    Public ReadOnly Property StoredQueries As BindingListEx(Of StoredQueryViewModel)
        Get
            Return _Views
        End Get
    End Property
    Private _Views As BindingListEx(Of StoredQueryViewModel)

#End Region 'View Models

#Region "Validation and Cleanup"

    ''' <summary>
    ''' Only clears the flag. Nothing calls Validate automatically afterwards.
    ''' </summary>
    Public Sub Invalidate()
        _IsValid = False
    End Sub

    ''' <summary>
    ''' AcceptChanges runs these steps in order. It snapshots the changed fields and renumbers every
    ''' field to Index + 1 with references remapped. Then it copies the backing fields into the
    ''' model and rebuilds the model's field list from each accepted field. Finally it loads the
    ''' script, clears the change flags and notifies listeners.
    ''' </summary>
    Public Overrides Sub AcceptChanges()
        Using logTimer As ExecutionTimer = New ExecutionTimer(_TimingLogger, "AcceptChanges")

            ' Load the Changed Fields Cache before applying any changes.
            LoadChangedFieldsCache()

            'Propagate the changes on the view-model to the model
            Dim pointers As New Dictionary(Of Integer, Integer)
            Dim scriptVM As ScriptViewModel
            For Each field As FieldViewModel In _Fields
                ' The keys are the old variable numbers, so two fields sharing a number make
                ' Dictionary.Add throw before the model is touched. For example, fields numbered
                ' 1, 3 and 4 at indexes 0, 1 and 2 give {1→1, 3→2, 4→3}, and an XAxis of 3 becomes
                ' 2.
                pointers.Add(field.VariableNumber, field.Index + 1)
                field.VariableNumber = field.Index + 1
            Next

            ' Index 0 makes UpdatePointers rewrite references in every field, not only the
            ' application-level pointers.
            UpdatePointers(pointers, 0)

            'Write back the changed data from the UI back to the Model
            _Model.FileName = _FileName
            _Model.Annotate1 = _Annotate1
            _Model.Annotate2 = _Annotate2
            _Model.AttrDowntime = _AttrDowntime
            _Model.AttrFreqDesc = _AttrFreqDesc
            _Model.AttrInterval = _AttrInterval
            _Model.AttrIntervalDesc = _AttrIntervalDesc
            _Model.AttrIntervalTime = _AttrIntervalTime
            _Model.AttrNormal = _AttrNormal
            _Model.AttrNormalDesc = _AttrNormalDesc
            _Model.AttrUnits = _AttrUnits
            _Model.AttrUnitsDesc = _AttrUnitsDesc
            _Model.AttrWeight = _AttrWeight
            _Model.AttrWeightDesc = _AttrWeightDesc
            _Model.AutoNumber = _AutoNumber
            _Model.CommandText = _CommandText
            _Model.ConnectionString = _ConnectionString
            _Model.DatabaseType = _DatabaseType

            _Model.HelpFile = _HelpFile
            _Model.History = _History
            _Model.ApplicationID = _ID
            _Model.LimitMax = _LimitMax
            _Model.LimitMin = _LimitMin
            _Model.LimitPercent = _LimitPercent
            _Model.LockVar = _LockVar
            _Model.TransactionLogFile = _LogFile
            _Model.PostProcess = _PostProcess
            _Model.PreProcess = _PreProcess
            _Model.Screens = _Screens
            _Model.SecurityField = _SecurityField
            _Model.SecurityLevel = _SecurityLevel
            _Model.Title = _Title
            _Model.XAxis = _XAxis
            _Model.UserName = _UserName
            ' ShowMessageLog is set to True on every accept, regardless of its earlier value in
            ' the model.
            _Model.ShowMessageLog = True
            _Model.CellEditMode = _CellEditMode
            _Model.RecalculateAlarmsOnEdit = _RecalculateAlarmsOnEdit
            _Model.RecordIdentifierVariable = _RecordIdentifierVariable

            'Save Fields
            _Model.Fields.Clear()
            ' The model's field list is rebuilt in view-model order after each field accepts its
            ' own changes. Fields no longer in the list therefore drop out of the model here.
            For Each field As FieldViewModel In _Fields
                field.AcceptChanges()
                _Model.Fields.Add(field.GetModel)
            Next

            'Save Script
            scriptVM = New ScriptViewModel With {.FileName = ModelUtils.ChangeQWExtension(FileName, "QWX")}
            ' A fresh ScriptViewModel loads from the QWX path of FileName. It is separate from the
            ' instance cached by the Script property, and its Script and ScriptReferencesUpdated
            ' are what the model receives.
            scriptVM.LoadScript()
            _Model.Script = scriptVM.Script
            _Model.ScriptReferencesUpdated = scriptVM.ScriptReferencesUpdated

            ' Version is not modified here. The notification prompts bindings to reread it, and
            ' through the override it also raises DirtyStateChanged.
            OnPropertyChanged("Version")
            SetUnchanged()
            ' Raised explicitly after SetUnchanged so that listeners read the cleared dirty state.
            RaiseEvent DirtyStateChanged(Me, EventArgs.Empty)
        End Using

    End Sub

    ''' <summary>
    ''' The application counts as changed when its own flag is set or when any field reports a
    ''' change.
    ''' </summary>
    Public Overrides ReadOnly Property IsChanged As Boolean
        Get
            Return MyBase.IsChanged OrElse _Fields.Any(Function(f) f.IsChanged)
        End Get
    End Property

#Region "Property Changed Cache"

    ''' <summary>
    ''' The cache is cleared first, so it reflects only the most recent AcceptChanges.
    ''' </summary>
    Private Sub LoadChangedFieldsCache()

        _ChangedFieldsCache.Clear()

        For Each fld In _Fields
            If fld.IsChanged Then
                _ChangedFieldsCache.Add(fld)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Resets the IsChanged status of all views in the changed fields cache
    ''' </summary>
    Private Sub ResetFieldsChangeStateFromCache()

        ' Only the cached fields are touched. Fields that were clean before the failed save stay
        ' clean, and no flag is cleared here.
        For Each field In _ChangedFieldsCache
            field.SetChanged()
        Next

    End Sub

#End Region

    ''' <summary>
    ''' Every property notification, including those from UpdatePointers and FileName, also raises
    ''' DirtyStateChanged.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(propertyName As String)
        MyBase.OnPropertyChanged(propertyName)
        RaiseEvent DirtyStateChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Marks the application changed and notifies listeners. FieldsListChanged calls it when a
    ''' field is added.
    ''' </summary>
    Public Overloads Sub SetModified()
        SetChanged()
        RaiseEvent DirtyStateChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Rebuilds everything from _Model, which holds the state of the last load or AcceptChanges.
    ''' All unsaved edits to settings, fields, rules and stored queries are dropped, and new
    ''' FieldViewModel instances replace the old ones.
    ''' </summary>
    Public Overrides Sub RejectChanges()
        InitializeViewModel()
        SetUnchanged()
        RaiseEvent DirtyStateChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Runs before the list removes an item. A field whose CanRemove returns False cancels the
    ''' removal and stays unflagged; otherwise it is marked IsDeleted and the removal proceeds.
    ''' </summary>
    Private Sub FieldsBeforeRemoveItem(sender As Object, e As BindingListExCancelEventArgs)
        Dim field As FieldViewModel = _Fields(e.ItemIndex)

        If Not field.CanRemove() Then
            e.Cancel = True
            Return
        End If

        field.IsDeleted = True
        e.Cancel = False
    End Sub

    ''' <summary>
    ''' Validates the view-model
    ''' </summary>
    Public Overrides Sub Validate()
        ' Invalidate runs first, so any exception leaves IsValid False. Application settings are
        ' checked in order and stop at the first failure; field checks follow and are handled
        ' differently.
        Invalidate()
        If String.IsNullOrEmpty(Title) Then
            Throw New ValidationException("Title must not be blank.", Me.GetDisplayName("Title"))
        End If

        If History < -1 Then
            Throw New ValidationException("Value for historical data points cannot be less than -1.", Me.GetDisplayName("History"))
        End If

        If LimitPercent < 1 OrElse LimitPercent > 100 Then
            Throw New ValidationException("Value must be between 1 and 100.", Me.GetDisplayName("LimitPercent"))
        End If

        If LimitMin < 0 OrElse LimitMin > LimitMax Then
            Throw New ValidationException("Value must be greater than 0 and less than or equal to the maximum value.", Me.GetDisplayName("LimitMin"))
        End If

        If LimitMax < LimitMin Then
            Throw New ValidationException("Value must be greater than or equal to the minimum value.", Me.GetDisplayName("LimitMax"))
        End If

        'AttrIntervalDuration
        Dim tsAttrIntervalTime As TimeSpan

        If Not String.IsNullOrEmpty(AttrIntervalTime) Then
            ' The reset goes through the AttrIntervalTime setter. Validation can therefore record
            ' an undo unit and raise change events.
            If Not TimeSpan.TryParse(AttrIntervalTime, tsAttrIntervalTime) Then
                AttrIntervalTime = "00:00"
            ElseIf (tsAttrIntervalTime.CompareTo(New TimeSpan(23, 59, 59)) > 0) Then
                Throw New ValidationException("Value should be smaller or equal to 23:59", Me.GetDisplayName("AttrIntervalTime"))
            End If
        End If

        ' 24 Mod AttrInterval must be 0: 8 passes, 7 fails with remainder 3, and 0 skips the
        ' check.
        If AttrInterval <> 0 AndAlso (24 Mod AttrInterval <> 0) Then
            Throw New ValidationException("Value for Interval Duration must divide evenly into 24.", Me.GetDisplayName("AttrInterval"))
        End If

        ' Variable number 0 means unset and is skipped. Any other value must equal some field's
        ' current VariableNumber.
        If XAxis <> 0 AndAlso Not Fields.Any(Function(t) XAxis = t.VariableNumber) Then
            Throw New ValidationException("X-Axis variable points to a variable number that does not exist.", Me.GetDisplayName("XAxis"))
        End If

        If Annotate1 <> 0 AndAlso Not Fields.Any(Function(t) Annotate1 = t.VariableNumber) Then
            Throw New ValidationException("Annotation variable points to a variable number that does not exist.", Me.GetDisplayName("Annotate1"))
        End If

        If Annotate2 <> 0 AndAlso Not Fields.Any(Function(t) Annotate2 = t.VariableNumber) Then
            Throw New ValidationException("Annotation variable points to a variable number that does not exist.", Me.GetDisplayName("Annotate2"))
        End If

        ' Only PopupLengthValidationException is collected. Any other exception from a field's
        ' Validate propagates at once and ends validation.
        Dim exceptionsList = New List(Of PopupLengthValidationException)()

        For Each field As FieldViewModel In Fields
            Try
                field.Validate()
            Catch ex As PopupLengthValidationException
                exceptionsList.Add(ex)
            End Try

        Next

        If exceptionsList.Count > 0 Then

            Dim allExceptions = String.Empty

            For Each ex In exceptionsList
                ' For each collected error, the matching field's Length is raised to the reported
                ' minimum and the field is validated again. An exception from that second Validate
                ' propagates.
                Dim fld = Fields.FirstOrDefault(Function(f) f.VariableNumber = ex.VarNumber)

                If fld IsNot Nothing Then
                    fld.Length = ex.MinPopupLength
                    fld.Validate()
                End If


                ' Each entry reads like 'V3, Min. length: 12', one per line.
                allExceptions = allExceptions & String.Format("V{0}, Min. length: {1}", ex.VarNumber, ex.MinPopupLength) & Environment.NewLine
            Next

            ' The lengths are already updated when the question appears. No, which is the default
            ' button, throws a ValidationException listing the entries; Yes lets validation finish
            ' and IsValid become True.
            Dim dr = MessageBox.Show(
             "The following variables have an incorrect length due to a popup file update:" & Environment.NewLine _
             & Environment.NewLine _
             & allExceptions _
             & Environment.NewLine _
             & "Do you want to continue with this structure change?",
             "Variable Length Validation",
             MessageBoxButtons.YesNo,
             MessageBoxIcon.Warning,
             MessageBoxDefaultButton.Button2)

            If dr = DialogResult.No Then
                Throw New ValidationException(allExceptions)
            End If

        End If


        ' If no exception, then set _IsValid to True
        _IsValid = True
    End Sub
#End Region 'Validation and Cleanup

#Region "Change and Message Logs"

    ''' <summary>
    ''' GetChangeLogData and GetMessageLogData read the whole log into memory; a log file that does
    ''' not exist gives an empty string.
    ''' </summary>
    Public Function GetChangeLogData() As String
        Return GetLogData(GetChangeLogAbosultePath())
    End Function

    Public Function GetMessageLogData() As String
        Return GetLogData(GetMessageLogAbosultePath())
    End Function

    ''' <summary>
    ''' A missing file gives "". Encoding.Default is the system ANSI code page. FileShare.ReadWrite
    ''' lets the open succeed while another handle has the file open for writing.
    ''' </summary>
    Private Function GetLogData(filename As String) As String
        If IO.File.Exists(filename) Then
            Using fs As New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using sr As New StreamReader(fs, System.Text.Encoding.Default)
                    Return sr.ReadToEnd
                End Using
            End Using
        Else
            Return ""
        End If
    End Function

#End Region 'Change and Message Logs

#Region "Dispose Pattern"

    ''' <summary>
    ''' Dispose of the current application and release all the resources tied up to it.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The first call with disposing True calls UnLock when the application is locked.
        ' disposedValue is set even when disposing is False, so every later call does nothing.
        If Not disposedValue Then
            If disposing Then
                If IsLocked Then
                    UnLock()
                End If
            End If
        End If

        disposedValue = True
    End Sub

    Private disposedValue As Boolean = False        ' To detect redundant calls

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


#End Region 'Dispose Pattern

#Region "Lists Handling"

    Private Sub FieldsListChanging(sender As Object, e As EventArgs)
    End Sub

    Private Sub RulesListChanging(sender As Object, e As EventArgs)
    End Sub

    ''' <summary>
    ''' UndoEngine.AddUnit runs before the base notification and before the setter assigns. The unit
    ''' is therefore recorded while the property still holds its old value.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanging(propertyName As String)
        'Add the current object (change unit) with the property that is going to be changed.
        UndoEngine.AddUnit(Me, propertyName)

        'Denote that the property is changing.
        MyBase.OnPropertyChanging(propertyName)
    End Sub

    ''' <summary>
    ''' Returns the largest field ID plus one. For example, IDs 0, 3 and 7 give 8, and an empty
    ''' Fields list gives 0 because maxID starts at -1.
    ''' </summary>
    Private Function GetNextFieldID() As Integer
        Dim maxID As Integer = -1

        For Each field As FieldViewModel In Me.Fields
            maxID = Math.Max(maxID, field.ID)
        Next

        Return maxID + 1
    End Function

    ''' <summary>
    ''' Appends fields after the current last field. When Fields is empty, numbering starts at 1.
    ''' </summary>
    Public Sub AddField(value As FieldViewModel)
        ' Wraps the single field in an array so it follows the same numbering and remapping as a
        ' batch.
        AddFields(New FieldViewModel() {value})
    End Sub

    ''' <summary>
    ''' Adds fields sent.
    ''' </summary>
    ''' <param name="values">The fields in the application.
    '''     (either a complete application (all fields), a new set of fields, a limited subset of fields)</param>
    Public Sub AddFields(values As IEnumerable(Of FieldViewModel))
        ' Incoming numbers are mapped to a consecutive run after the last field. For example,
        ' after a last field V5, incoming fields numbered 1 and 2 become V6 and V7 with pointers
        ' {1→6, 2→7}. A Lookup field in the batch that pointed at 1 now points at 6. Incoming
        ' fields that share a number make Dictionary.Add throw.
        Dim pointers As New Dictionary(Of Integer, Integer)
        Dim currentVariableNumber As Integer
        ' The run starts after the last field's number rather than the largest one. The two are
        ' the same while fields stay numbered by position.
        Dim nextVariableNumber As Integer = If(Fields.Count = 0, 1, Fields.Last.VariableNumber + 1)
        ' this is the Greatest(Field Number) + 1

        For i As Integer = 0 To values.Count - 1
            currentVariableNumber = values(i).VariableNumber
            pointers.Add(currentVariableNumber, nextVariableNumber)
            values(i).VariableNumber = nextVariableNumber
            nextVariableNumber += 1
        Next


        ' Update the Lookup Fields to use fields that have been added
        For Each field As FieldViewModel In values
            ' Each incoming field de-duplicates its own name before the batch joins the list.
            field.EnsureNameIsNotDuplicate()
            If field.Type = FieldType.Lookup Then
                ' Lookup and Viewer references are remapped only within the batch. A value of 0,
                ' or a number that belongs to no incoming field, is left as it was, so references
                ' to existing fields keep their numbers.
                If field.LookupField.HasValue AndAlso field.LookupField.Value <> 0 _
                    AndAlso pointers.ContainsKey(field.LookupField.Value) Then
                    field.SetLookupField(pointers(field.LookupField.Value))

                End If

            End If

            If field.Type = FieldType.Viewer Then
                If field.RangeField.HasValue AndAlso field.RangeField.Value <> 0 _
                    AndAlso pointers.ContainsKey(field.RangeField.Value) Then
                    field.SetRangeField(pointers(field.RangeField.Value))

                End If
            End If

            ' Marks each incoming field as new before the batch enters the list.
            field.SetNew()
        Next

        ' The numbers and references are final before AddRange, so any list notification handlers
        ' see the remapped values.
        Fields.AddRange(values)
    End Sub

    Public Sub InsertField(index As Integer, value As FieldViewModel)
        InsertFields(index, New FieldViewModel() {value})
    End Sub

    ''' <summary>
    ''' An index at or past the end delegates to AddFields. Otherwise incoming fields are numbered
    ''' from the current number of the field at index. For example, with V1..V4, one field numbered
    ''' 9 inserted at index 1 becomes V2, with pointers {9→2}. Existing fields are renumbered by
    ''' FieldsListChanged when ItemAdded notifications arrive.
    ''' </summary>
    Public Sub InsertFields(index As Integer, values As IEnumerable(Of FieldViewModel))
        'Adjust the variable numbers.
        Dim pointers As New Dictionary(Of Integer, Integer)
        Dim currentVariableNumber As Integer

        If index >= Fields.Count Then
            AddFields(values)
            Return
        End If

        Dim nextVariableNumber As Integer = Fields(index).VariableNumber

        For i As Integer = 0 To values.Count - 1
            currentVariableNumber = values(i).VariableNumber
            pointers.Add(currentVariableNumber, nextVariableNumber)
            values(i).VariableNumber = nextVariableNumber
            nextVariableNumber += 1
        Next

        ' Update the Lookup Fields to use fields that have been added
        For Each field As FieldViewModel In values
            field.EnsureNameIsNotDuplicate()
            If field.Type = FieldType.Lookup Then
                If field.LookupField.HasValue AndAlso field.LookupField.Value <> 0 _
                    AndAlso pointers.ContainsKey(field.LookupField.Value) Then
                    field.SetLookupField(pointers(field.LookupField.Value))

                End If

            End If


            If field.Type = FieldType.Viewer Then
                If field.RangeField.HasValue AndAlso field.RangeField.Value <> 0 _
                    AndAlso pointers.ContainsKey(field.RangeField.Value) Then
                    field.SetRangeField(pointers(field.RangeField.Value))

                End If
            End If

            field.SetNew()
        Next

        Fields.InsertRange(index, values)
    End Sub

    ''' <summary>
    ''' Removal goes through the Fields list, where the BeforeRemoveItem and ListChanged handlers
    ''' attached in InitializeViewModel apply.
    ''' </summary>
    Public Sub RemoveField(value As FieldViewModel)
        Fields.Remove(value)
    End Sub


    ''' <summary>
    ''' Fields(index) throws for an index outside the list.
    ''' </summary>
    Public Sub RemoveFieldAt(index As Integer)
        RemoveField(Fields(index))
    End Sub

    ''' <summary>
    ''' Keeps VariableNumber equal to position + 1 after list adds, deletes and moves. Each case
    ''' collects an old-to-new number map and passes it to UpdatePointers, so references across the
    ''' application follow the renumbered fields.
    ''' </summary>
    Private Sub FieldsListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs)
        Dim field As FieldViewModel
        Dim variableNumber As Integer
        Dim pointers As New Dictionary(Of Integer, Integer)

        Select Case e.ListChangedType
            Case ListChangedType.ItemAdded
                ' List notifications are switched off while numbers and indexes change. A single
                ' ResetBindings at the end then refreshes every bound view.
                Fields.RaiseListChangedEvents = False

                field = _Fields(e.NewIndex)
                field.Application = Me
                SetModified()

                pointers.Clear()

                ' For example, with V1, V2 and V3, adding at index 1 gives four items. The loop
                ' renumbers the old V2 to 3 and the old V3 to 4, so pointers become {2→3, 3→4}.
                For i As Integer = e.NewIndex + 1 To Fields.Count - 1
                    variableNumber = Fields(i).VariableNumber
                    Fields(i).VariableNumber = i + 1
                    pointers.Add(variableNumber, Fields(i).VariableNumber)
                    Fields(i).Index = i
                Next

                ' Remapping starts at NewIndex + 1, so only fields after the new one have their
                ' own references rewritten. Application-level pointers are remapped in every case.
                UpdatePointers(pointers, e.NewIndex + 1)

                ' Only the new field's Index is set here. Its VariableNumber is the one AddFields
                ' or InsertFields assigned before insertion.
                field.Index = e.NewIndex
                Fields.RaiseListChangedEvents = True
                Fields.ResetBindings()

            ' For example, with V1, V2 and V3, removing index 1 leaves the old V3 at index 1; it
            ' is decremented to 2, giving {3→2}. The removed number is not in the map, so
            ' references to it are left unchanged.
            Case ListChangedType.ItemDeleted
                Fields.RaiseListChangedEvents = False

                For i As Integer = e.NewIndex To _Fields.Count - 1
                    variableNumber = _Fields(i).VariableNumber
                    ' Decrementing by one relies on the remaining fields having been numbered by
                    ' position before the deletion.
                    _Fields(i).VariableNumber -= 1
                    _Fields(i).SetIndex(i)
                    pointers.Add(variableNumber, _Fields(i).VariableNumber)
                Next

                UpdatePointers(pointers, e.NewIndex)

                Fields.RaiseListChangedEvents = True
                Fields.ResetBindings()

            ' For example, with V1, V2 and V3, moving index 0 to 2 gives V2, V3, V1. The loop then
            ' visits indexes 0 to 2 and builds {2→1, 3→2, 1→3}.
            Case ListChangedType.ItemMoved
                Fields.RaiseListChangedEvents = False

                If e.OldIndex < e.NewIndex Then
                    For x As Integer = e.OldIndex To e.NewIndex
                        variableNumber = _Fields(x).VariableNumber
                        ' For distinct items IndexOf returns x, so VariableNumber becomes x + 1.
                        _Fields(x).VariableNumber = _Fields.IndexOf(_Fields(x)) + 1
                        _Fields(x).SetIndex(x)
                        pointers.Add(variableNumber, _Fields(x).VariableNumber)
                    Next

                    ' Remapping starts at the lower of the two indexes, so fields before the moved
                    ' range are not scanned for references.
                    UpdatePointers(pointers, e.OldIndex)
                Else
                    For x As Integer = e.NewIndex To e.OldIndex
                        variableNumber = _Fields(x).VariableNumber
                        _Fields(x).VariableNumber = _Fields.IndexOf(_Fields(x)) + 1
                        _Fields(x).SetIndex(x)
                        pointers.Add(variableNumber, _Fields(x).VariableNumber)
                    Next

                    UpdatePointers(pointers, e.NewIndex)
                End If

                Fields.RaiseListChangedEvents = True
                Fields.ResetBindings()

        End Select
    End Sub

    ''' <summary>
    ''' Update the specified pointers.
    ''' </summary>
    Private Sub UpdatePointers(pointers As Dictionary(Of Integer, Integer), index As Integer)
        ' An empty map returns at once. Each application-level pointer is looked up once by its
        ' current value, so mappings are never chained: with {2→1, 1→3}, an XAxis of 1 becomes 3
        ' and stays 3. A pointer holding 0 stays 0, since variable numbers start at 1.
        If pointers.Count = 0 Then Return

        ' Backing fields are written directly, bypassing the setters, so no undo units are
        ' recorded. OnPropertyChanged still notifies bindings and raises DirtyStateChanged.
        If _RecordIdentifierVariable.HasValue AndAlso pointers.ContainsKey(_RecordIdentifierVariable.Value) Then
            _RecordIdentifierVariable = pointers(_RecordIdentifierVariable.Value)
            OnPropertyChanged("RecordIdentifierVariable")
        End If

        If pointers.ContainsKey(_Annotate1) Then
            _Annotate1 = pointers(_Annotate1)
            OnPropertyChanged("Annotate1")
        End If

        If pointers.ContainsKey(_Annotate2) Then
            _Annotate2 = pointers(_Annotate2)
            OnPropertyChanged("Annotate2")
        End If

        If pointers.ContainsKey(_XAxis) Then
            _XAxis = pointers(_XAxis)
            OnPropertyChanged("XAxis")
        End If

        If pointers.ContainsKey(_AutoNumber) Then
            _AutoNumber = pointers(_AutoNumber)
            OnPropertyChanged("AutoNumber")
        End If

        If pointers.ContainsKey(_AttrDowntime) Then
            _AttrDowntime = pointers(_AttrDowntime)
            OnPropertyChanged("AttrDowntime")
        End If

        If pointers.ContainsKey(_AttrWeight) Then
            _AttrWeight = pointers(_AttrWeight)
            OnPropertyChanged("AttrWeight")
        End If

        If pointers.ContainsKey(_AttrNormal) Then
            _AttrNormal = pointers(_AttrNormal)
            OnPropertyChanged("AttrNormal")
        End If

        If pointers.ContainsKey(_AttrUnits) Then
            _AttrUnits = pointers(_AttrUnits)
            OnPropertyChanged("AttrUnits")
        End If

        If pointers.ContainsKey(_SecurityField) Then
            _SecurityField = pointers(_SecurityField)
            OnPropertyChanged("SecurityField")
        End If

        If pointers.ContainsKey(_LockVar) Then
            _LockVar = pointers(_LockVar)
            OnPropertyChanged("LockVar")
        End If

        ' The numeric map is turned into string keys for CalculationHelper.ReplaceVariables; for
        ' example, {3→2} becomes {'V3'→'V2'}.
        Dim modifiedPointers As New Dictionary(Of String, String)

        For Each p As KeyValuePair(Of Integer, Integer) In pointers
            modifiedPointers.Add("V" & p.Key, "V" & p.Value)
        Next

        Dim field As FieldViewModel

        ' Only fields from index onward are scanned for Lookup, Viewer and Calculation references.
        For i As Integer = index To Fields.Count - 1
            field = Fields(i)

            If field.Type = FieldType.Lookup Then
                ' Unlike AddFields, a LookupField of 0 is not excluded here. It changes only if 0
                ' appears as a key, which position-based renumbering never produces.
                If field.LookupField.HasValue AndAlso pointers.ContainsKey(field.LookupField.Value) Then
                    field.SetLookupField(pointers(field.LookupField.Value))
                End If

            End If

            If field.Type = FieldType.Viewer Then
                If field.RangeField.HasValue AndAlso pointers.ContainsKey(field.RangeField.Value) Then
                    field.SetRangeField(pointers(field.RangeField.Value))
                End If

            End If

            ' CalculationHelper expands the calculation, applies the 'V' map and compresses the
            ' result. SetCalculation runs only when the result differs ignoring case, so a result
            ' that differs only in letter case leaves the stored text unchanged.
            If field.Type = FieldType.Calculation Then
                If modifiedPointers.Count > 0 Then
                    Dim result As String = CalculationHelper.Expand(field.Calculation)
                    result = CalculationHelper.ReplaceVariables(result, modifiedPointers)
                    result = CalculationHelper.Compress(result)

                    If Not result.Equals(field.Calculation, StringComparison.InvariantCultureIgnoreCase) Then
                        field.SetCalculation(result)
                    End If
                End If

            End If
        Next
    End Sub

#End Region 'Lists Handling

    ''' <summary>
    ''' Created on first read, after which the same list is returned. Callers change the selection
    ''' by editing the returned list directly.
    ''' </summary>
    Private _SelectedFields As List(Of FieldViewModel)
    Public ReadOnly Property SelectedFields As List(Of FieldViewModel)
        Get
            If _SelectedFields Is Nothing Then
                _SelectedFields = New List(Of FieldViewModel)
            End If

            Return _SelectedFields
        End Get
    End Property

End Class
