' Holds the settings of one application file as plain properties with defaults, plus lazily
' created sets of fields, rules and stored queries, and works out which files on disk belong with
' it. The external-files method and the instance GetRelatedApplicationFiles both set the process
' current directory to the application file's folder before resolving paths, so relative names
' resolve against that folder, and the change is shared by the whole process. The shared
' GetRelatedApplicationFiles builds a fixed set of sibling file names from a source path. The
' instance overload adds one entry per stored query, keyed by StoredQuery plus the query ID.
Imports System.ComponentModel
Imports System.IO

''' <summary>
''' Does not derive from BaseModel, so its setters raise no change notifications and nothing here
''' tracks edits.
''' </summary>
Public Class ApplicationSchemaModel
    ''' <summary>
    ''' _ApplicationID starts at -1, while the other integer settings start at 0 unless given an
    ''' initializer below.
    ''' </summary>
    Private _ApplicationID As Integer = -1
    Private _FileName As String
    Private _Annotate1 As Integer
    Private _Annotate2 As Integer
    Private _AttrDowntime As Integer
    Private _AttrFreqDesc As String
    Private _AttrInterval As Double
    Private _AttrIntervalDesc As String
    Private _AttrIntervalTime As String
    Private _AttrNormal As Integer
    Private _AttrNormalDesc As String
    Private _AttrUnits As Integer
    Private _AttrUnitsDesc As String
    Private _AttrWeight As Integer
    Private _AttrWeightDesc As String
    Private _AutoNumber As Integer
    Private _CommandText As String
    Private _ConnectionString As String
    Private _DatabaseType As Integer
    Private _HelpFile As String
    ''' <summary>
    ''' New instances start with History and LimitMax at 100 and LimitMin and LimitPercent at 20.
    ''' The setters accept any value, so nothing keeps LimitMin at or below LimitMax.
    ''' </summary>
    Private _History As Integer = 100
    Private _LimitMax As Integer = 100
    Private _LimitMin As Integer = 20
    Private _LimitPercent As Integer = 20
    Private _LockVar As Integer
    Private _TransactionLogFile As String
    Private _MessageLogFile As String
    Private _PostProcess As String
    Private _PreProcess As String
    Private _Screens As ApplicationScreenFlags
    Private _SecurityField As Integer
    Private _SecurityLevel As SecurityLevelFlags
    ''' <summary>
    ''' A new model reports this title and version 6.0 until they are set.
    ''' </summary>
    Private _Title As String = "Untitled Application"
    Private _Version As Double = 6.0
    Private _XAxis As Integer
    Private _Script As String
    Private _RecordLength As Integer

    ''' <summary>
    ''' The three sets are created on the first read of Fields, Rules or StoredQueries, so they are
    ''' Nothing only until that read.
    ''' </summary>
    Private _Fields As HashSet(Of FieldSchemaModel)
    Private _Rules As HashSet(Of RuleModel)
    Private _StoredQueries As HashSet(Of StoredQueryModel)

    Private _UserName As String
    Private _IsLocked As Boolean
    Private _ShowMessageLog As Boolean
    ''' <summary>
    ''' Both dates stay at Date.MinValue until assigned.
    ''' </summary>
    Private _FirstDateTime As Date = Date.MinValue
    Private _LastDateTime As Date = Date.MinValue

    ''' <summary>
    ''' These nullable settings start as Nothing, which callers can tell apart from an explicit
    ''' False or 0.
    ''' </summary>
    Private _CellEditMode As Boolean? = Nothing
    Private _RecalculateAlarmsOnEdit As Boolean? = Nothing
    Private _RecordIdentifierVariable As Integer? = Nothing

    ''' <summary>
    ''' Key prefix of the stored queries' view files among the related files ("V" plus the query ID).
    ''' </summary>
    Public Const StoredQuery As String = "V"

    Public Property Password As String

    ''' <summary>
    ''' Returns the same value as FileName, with nothing resolved or checked.
    ''' </summary>
    Public Function GetApplicationFileName() As String
        Return FileName
    End Function

    Public Property ApplicationID As Integer
        Get
            Return _ApplicationID
        End Get
        Set(value As Integer)
            _ApplicationID = value
        End Set
    End Property

    Public Property FileName As String
        Get
            Return _FileName
        End Get
        Set(value As String)
            _FileName = value
        End Set
    End Property

    ''' <summary>
    ''' DisplayNameAttribute supplies the text shown by tools that read it, such as a property grid,
    ''' so Annotate1 appears as X-Axis Variable 2 and XAxis as X-Axis Variable 1.
    ''' </summary>
    <DisplayName("X-Axis Variable 2")>
    Public Property Annotate1 As Integer
        Get
            Return _Annotate1
        End Get
        Set(value As Integer)
            _Annotate1 = value
        End Set
    End Property

    <DisplayName("Annotated Field")>
    Public Property Annotate2 As Integer
        Get
            Return _Annotate2
        End Get
        Set(value As Integer)
            _Annotate2 = value
        End Set
    End Property

    Public Property AttrDowntime As Integer
        Get
            Return _AttrDowntime
        End Get
        Set(value As Integer)
            _AttrDowntime = value
        End Set
    End Property

    Public Property AttrFreqDesc As String
        Get
            Return _AttrFreqDesc
        End Get
        Set(value As String)
            _AttrFreqDesc = value
        End Set
    End Property

    Public Property AttrInterval As Double
        Get
            Return _AttrInterval
        End Get
        Set(value As Double)
            _AttrInterval = value
        End Set
    End Property

    Public Property AttrIntervalDesc As String
        Get
            Return _AttrIntervalDesc
        End Get
        Set(value As String)
            _AttrIntervalDesc = value
        End Set
    End Property

    Public Property AttrIntervalTime As String
        Get
            Return _AttrIntervalTime
        End Get
        Set(value As String)
            _AttrIntervalTime = value
        End Set
    End Property

    Public Property AttrNormal As Integer
        Get
            Return _AttrNormal
        End Get
        Set(value As Integer)
            _AttrNormal = value
        End Set
    End Property

    Public Property AttrNormalDesc As String
        Get
            Return _AttrNormalDesc
        End Get
        Set(value As String)
            _AttrNormalDesc = value
        End Set
    End Property

    Public Property AttrUnits As Integer
        Get
            Return _AttrUnits
        End Get
        Set(value As Integer)
            _AttrUnits = value
        End Set
    End Property

    Public Property AttrUnitsDesc As String
        Get
            Return _AttrUnitsDesc
        End Get
        Set(value As String)
            _AttrUnitsDesc = value
        End Set
    End Property

    Public Property AttrWeight As Integer
        Get
            Return _AttrWeight
        End Get
        Set(value As Integer)
            _AttrWeight = value
        End Set
    End Property

    Public Property AttrWeightDesc As String
        Get
            Return _AttrWeightDesc
        End Get
        Set(value As String)
            _AttrWeightDesc = value
        End Set
    End Property

    Public Property AutoNumber As Integer
        Get
            Return _AutoNumber
        End Get
        Set(value As Integer)
            _AutoNumber = value
        End Set
    End Property

    Public Property CommandText As String
        Get
            Return _CommandText
        End Get
        Set(value As String)
            _CommandText = value
        End Set
    End Property

    Public Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
        Set(value As String)
            _ConnectionString = value
        End Set
    End Property

    Public Property DatabaseType As Integer
        Get
            Return _DatabaseType
        End Get
        Set(value As Integer)
            _DatabaseType = value
        End Set
    End Property

    Public Property HelpFile As String
        Get
            Return _HelpFile
        End Get
        Set(value As String)
            _HelpFile = value
        End Set
    End Property

    Public Property History As Integer
        Get
            Return _History
        End Get
        Set(value As Integer)
            _History = value
        End Set
    End Property

    Public Property LimitMax As Integer
        Get
            Return _LimitMax
        End Get
        Set(value As Integer)
            _LimitMax = value
        End Set
    End Property

    Public Property LimitMin As Integer
        Get
            Return _LimitMin
        End Get
        Set(value As Integer)
            _LimitMin = value
        End Set
    End Property

    Public Property LimitPercent As Integer
        Get
            Return _LimitPercent
        End Get
        Set(value As Integer)
            _LimitPercent = value
        End Set
    End Property

    Public Property LockVar As Integer
        Get
            Return _LockVar
        End Get
        Set(value As Integer)
            _LockVar = value
        End Set
    End Property

    Public Property TransactionLogFile As String
        Get
            Return _TransactionLogFile
        End Get
        Set(value As String)
            _TransactionLogFile = value
        End Set
    End Property

    Public Property PostProcess As String
        Get
            Return _PostProcess
        End Get
        Set(value As String)
            _PostProcess = value
        End Set
    End Property

    Public Property PreProcess As String
        Get
            Return _PreProcess
        End Get
        Set(value As String)
            _PreProcess = value
        End Set
    End Property

    Public Property RecordLength As Integer
        Get
            Return _RecordLength
        End Get
        Set(value As Integer)
            _RecordLength = value
        End Set
    End Property

    Public Property Screens As ApplicationScreenFlags
        Get
            Return _Screens
        End Get
        Set(value As ApplicationScreenFlags)
            _Screens = value
        End Set
    End Property

    Public Property SecurityField As Integer
        Get
            Return _SecurityField
        End Get
        Set(value As Integer)
            _SecurityField = value
        End Set
    End Property

    Public Property SecurityLevel As SecurityLevelFlags
        Get
            Return _SecurityLevel
        End Get
        Set(value As SecurityLevelFlags)
            _SecurityLevel = value
        End Set
    End Property

    Public Property ShowMessageLog As Boolean
        Get
            Return _ShowMessageLog
        End Get
        Set(value As Boolean)
            _ShowMessageLog = value
        End Set
    End Property

    Public Property Title As String
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
        End Set
    End Property

    Public Property Version As Double
        Get
            Return _Version
        End Get
        Set(value As Double)
            _Version = value
        End Set
    End Property

    <DisplayName("X-Axis Variable 1")>
    Public Property XAxis As Integer
        Get
            Return _XAxis
        End Get
        Set(value As Integer)
            _XAxis = value
        End Set
    End Property

    Public Property ScriptReferencesUpdated As Boolean

    Public Property Script As String
        Get
            Return _Script
        End Get
        Set(value As String)
            _Script = value
        End Set
    End Property

    ''' <summary>
    ''' The getter never returns Nothing, because it builds an empty HashSet on first read, and
    ''' callers add and remove through that reference. Adding an item equal to one already in the
    ''' set stores nothing. The private setter casts with CType, so a collection that is not a
    ''' HashSet throws InvalidCastException. Setting Nothing makes the next read create a fresh set.
    ''' </summary>
    Public Property Fields As ICollection(Of FieldSchemaModel)
        Get
            If (_Fields Is Nothing) Then
                _Fields = New HashSet(Of FieldSchemaModel)()
            End If
            Return _Fields
        End Get
        Private Set(value As ICollection(Of FieldSchemaModel))
            _Fields = CType(value, HashSet(Of FieldSchemaModel))
        End Set
    End Property

    ''' <summary>
    ''' Rules and StoredQueries follow the same lazy creation and cast rules as Fields.
    ''' </summary>
    Public Property Rules As ICollection(Of RuleModel)
        Get
            If (_Rules Is Nothing) Then
                _Rules = New HashSet(Of RuleModel)()
            End If
            Return _Rules
        End Get
        Private Set(value As ICollection(Of RuleModel))
            _Rules = CType(value, HashSet(Of RuleModel))
        End Set
    End Property

    Public Property StoredQueries As ICollection(Of StoredQueryModel)
        Get
            If (_StoredQueries Is Nothing) Then
                _StoredQueries = New HashSet(Of StoredQueryModel)()
            End If
            Return _StoredQueries
        End Get
        Private Set(value As ICollection(Of StoredQueryModel))
            _StoredQueries = CType(value, HashSet(Of StoredQueryModel))
        End Set
    End Property

    Public Property UserName As String
        Get
            Return _UserName
        End Get
        Set(value As String)
            _UserName = value
        End Set
    End Property

    Public Property IsLocked As Boolean
        Get
            Return _IsLocked
        End Get
        Set(value As Boolean)
            _IsLocked = value
        End Set
    End Property

    Public Property FirstDateTime As Date
        Get
            Return _FirstDateTime
        End Get
        Set(value As Date)
            _FirstDateTime = value
        End Set
    End Property

    Public Property LastDateTime As Date
        Get
            Return _LastDateTime
        End Get
        Set(value As Date)
            _LastDateTime = value
        End Set
    End Property

    Public Property CellEditMode As Boolean?
        Get
            Return _CellEditMode
        End Get
        Set(value As Boolean?)
            _CellEditMode = value
        End Set
    End Property

    Public Property RecalculateAlarmsOnEdit As Boolean?
        Get
            Return _RecalculateAlarmsOnEdit
        End Get
        Set(value As Boolean?)
            _RecalculateAlarmsOnEdit = value
        End Set
    End Property

    Public Property RecordIdentifierVariable As Integer?
        Get
            Return _RecordIdentifierVariable
        End Get
        Set(value As Integer?)
            _RecordIdentifierVariable = value
        End Set
    End Property

    ''' <summary>
    ''' Collects absolute paths named by HelpFile and by each field's output, input, help and popup
    ''' file settings, skipping values that ModelUtils.IsValidFilePath rejects. The paths are built,
    ''' not checked on disk.
    ''' </summary>
    Public Function GetRelatedApplicationExternalFiles() As List(Of String)
        Dim relatedFiles As New List(Of String)

        ' If the application file is missing, returns an empty list before the current directory
        ' is changed.
        If Not System.IO.File.Exists(Me.FileName) Then
            Return relatedFiles
        End If

        ' Path.GetFullPath resolves relative names against the process current directory, so that
        ' directory is set to the application's folder first. The change is process-wide and
        ' remains after the method returns.
        Directory.SetCurrentDirectory(ModelUtils.GetDirectoryNameOrRoot(Me.FileName))

        If (ModelUtils.IsValidFilePath(Me.HelpFile)) Then
            relatedFiles.Add(Path.GetFullPath(Me.HelpFile))
        End If

        For Each fieldSchema As FieldSchemaModel In Me.Fields
            ' Output and input files are listed under the .IO extension. For example, OutputFile
            ' "data\out.txt" becomes "<application folder>\data\out.IO".
            If ModelUtils.IsValidFilePath(fieldSchema.OutputFile) Then
                relatedFiles.Add(Path.GetFullPath(Path.ChangeExtension(fieldSchema.OutputFile, ".IO")))
            End If

            If ModelUtils.IsValidFilePath(fieldSchema.InputFile) Then
                relatedFiles.Add(Path.GetFullPath(Path.ChangeExtension(fieldSchema.InputFile, ".IO")))
            End If

            If ModelUtils.IsValidFilePath(fieldSchema.HelpFile) Then
                relatedFiles.Add(Path.GetFullPath(fieldSchema.HelpFile))
            End If

            ' Only Popup and Lookup fields contribute their popup file, as three paths with the
            ' .QPT, .QPD and .QPI extensions. Or evaluates both type comparisons, which has no
            ' side effect here.
            If (fieldSchema.Type = FieldType.Popup Or fieldSchema.Type = FieldType.Lookup) AndAlso ModelUtils.IsValidFilePath(fieldSchema.PopupFile) Then
                relatedFiles.Add(Path.GetFullPath(Path.ChangeExtension(fieldSchema.PopupFile, ".QPT")))
                relatedFiles.Add(Path.GetFullPath(Path.ChangeExtension(fieldSchema.PopupFile, ".QPD")))
                relatedFiles.Add(Path.GetFullPath(Path.ChangeExtension(fieldSchema.PopupFile, ".QPI")))
            End If
        Next

        ' Distinct drops repeats where fields share a file. It uses default case-sensitive string
        ' equality, so paths that differ only in letter case both remain.
        Return relatedFiles.Distinct().ToList()
    End Function

    ''' <summary>
    ''' Builds the sibling file names for an application path without checking which of them exist,
    ''' except for the QWX entry. The keys are fixed names that do not depend on the suffix.
    ''' </summary>
    Public Shared Function GetRelatedApplicationFiles(ByVal srcFileName As String) As Dictionary(Of String, String)
        Dim versionSuffix = ""
        ' A source extension ending in 6, e.g. "APP.QWT6", makes every suffixed entry end in 6,
        ' giving "APP.QWD6", "APP.QWM6.TMP" and "APP.QWSDB6.LOCK".
        If (Path.GetExtension(srcFileName).EndsWith("6")) Then versionSuffix = "6"

        Dim versionSuffixX = ""
        ' QWX takes its suffix from whether a .QWX6 file exists beside the source, regardless of
        ' the source extension. A relative srcFileName is checked against the current directory.
        If (File.Exists(Path.ChangeExtension(srcFileName, ".QWX6"))) Then versionSuffixX = "6"

        ' ChangeExtension replaces only the last extension and adds a missing dot, so "LOGS.QWSDB"
        ' turns "APP.QWT" into "APP.LOGS.QWSDB". ADL, ADL6 and LOG never take the suffix.
        Dim exts As New Dictionary(Of String, String) From {
            {"QWT", Path.ChangeExtension(srcFileName, ".QWT" & versionSuffix)},
            {"QWD", Path.ChangeExtension(srcFileName, ".QWD" & versionSuffix)},
            {"QWI", Path.ChangeExtension(srcFileName, ".QWI" & versionSuffix)},
            {"QWA", Path.ChangeExtension(srcFileName, ".QWA" & versionSuffix)},
            {"QVM", Path.ChangeExtension(srcFileName, ".QVM" & versionSuffix)},
            {"QWL", Path.ChangeExtension(srcFileName, ".QWL" & versionSuffix)},
            {"QWM", Path.ChangeExtension(srcFileName, ".QWM" & versionSuffix)},
            {"QWM.TMP", Path.ChangeExtension(srcFileName, $".QWM{versionSuffix}.TMP")},
            {"QWX", Path.ChangeExtension(srcFileName, ".QWX" & versionSuffixX)},
            {"QWN", Path.ChangeExtension(srcFileName, ".QWN" & versionSuffix)},
            {"QWSDB", Path.ChangeExtension(srcFileName, ".QWSDB" & versionSuffix)},
            {"QWSDB.LOCK", Path.ChangeExtension(srcFileName, $".QWSDB{versionSuffix}.LOCK")},
            {"LOGS.QWSDB", Path.ChangeExtension(srcFileName, "LOGS.QWSDB" & versionSuffix)},
            {"ADL", Path.ChangeExtension(srcFileName, ".ADL")},
            {"ADL6", Path.ChangeExtension(srcFileName, ".ADL6")},
            {"LOG", Path.ChangeExtension(srcFileName, ".LOG")}
        }
        Return exts
    End Function

    ''' <summary>
    ''' Sets the current directory to the application's folder before the shared overload runs, so
    ''' its .QWX6 existence test on a relative FileName looks in that folder. It then adds the
    ''' stored query entries.
    ''' </summary>
    Public Function GetRelatedApplicationFiles() As Dictionary(Of String, String)
        Dim srcFileName = Me.FileName
        Dim currentDir As String = ModelUtils.GetDirectoryNameOrRoot(srcFileName)

        Directory.SetCurrentDirectory(currentDir)

        Dim exts = GetRelatedApplicationFiles(srcFileName)

        Dim versionPrefix = ""
        ' With a 6-suffixed extension, a stored query with ID 3 maps to "APP.QVM6.V3", and
        ' otherwise to "APP.V3". Either way its key is "V3".
        If (Path.GetExtension(srcFileName).EndsWith("6")) Then versionPrefix = "QVM6."

        For Each item As StoredQueryModel In Me.StoredQueries
            ' Dictionary.Add throws ArgumentException if two stored queries share an ID, since
            ' their keys would collide.
            exts.Add(StoredQuery & item.ID, Path.ChangeExtension(srcFileName, $".{versionPrefix}V" & item.ID))
        Next

        Return exts
    End Function
End Class
