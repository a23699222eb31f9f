' Holds the administrator's per-user window layout, panel visibility and recent-file list, and
' exposes shared install paths and security settings. Settings are read into backing fields by
' InitializeViewModel. Any setter that raises a change notification calls AcceptChanges, which
' writes the Settings section back at once. The recent-file list lives in a second config file and
' is reloaded before each add or remove, then rewritten in full. Path properties reload
' SharedConfig on every read, and security properties open a fresh SecurityDataService per access.
' Dispose releases the config objects through ModelUtils.SafeReleaseComObject.
Imports System.ComponentModel
Imports Com = Lorvilor.QualityWindow.SecurityDomain
Imports System.Drawing
Imports PELTENOR.Core.Configuration.Options
Imports QW.Logging
Imports QWAppConfig60


''' <summary>
''' SettingsViewModel used in the SettingsView
''' </summary>
Public Class SettingsViewModel
    Inherits BaseViewModel
    Implements IDisposable

    Private ReadOnly _logger As New QWLogger(GetType(SettingsViewModel))


    Public Sub New()
        MyBase.New()
        ' InitializeViewModel assigns backing fields directly rather than through the setters, so
        ' no change notification, and therefore no save, fires while the object is being built.
        InitializeViewModel()
        Me.SetNew()

    End Sub

#Region " IDisposable "

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)

        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposed Then

            ' For each config file the Reader and Writer are released before the ConfigFile that
            ' holds them. Because _disposed is set afterwards, a second Dispose call does nothing.
            ' The disposing argument is not consulted.
            Lorvilor.QualityWindow.Models.ModelUtils.SafeReleaseComObject(Me._config.Reader, "_IConfigReader")
            Lorvilor.QualityWindow.Models.ModelUtils.SafeReleaseComObject(Me._config.Writer, "_IConfigWriter")
            Lorvilor.QualityWindow.Models.ModelUtils.SafeReleaseComObject(Me._config, "ConfigFile")
            Lorvilor.QualityWindow.Models.ModelUtils.SafeReleaseComObject(Me._openAppConfig.Reader, "_IConfigReader")
            Lorvilor.QualityWindow.Models.ModelUtils.SafeReleaseComObject(Me._openAppConfig.Writer, "_IConfigWriter")
            Lorvilor.QualityWindow.Models.ModelUtils.SafeReleaseComObject(Me._openAppConfig, "OpenAppConfig")
            Lorvilor.QualityWindow.Models.ModelUtils.SafeReleaseComObject(Me._sharedConfig, "SharedConfig")

            ' Set the Disposed flag.
            Me._disposed = True
        End If
    End Sub

#End Region

    Private _EmailServerOptions As EmailServerOptions
    Private _GlobalOptions As GlobalOptions


    ''' <summary>
    ''' GlobalOptions and EmailServerOptions are each created by their Create factory on first
    ''' access and then cached for the life of this instance.
    ''' </summary>
    Public ReadOnly Property GlobalOptions As GlobalOptions
        Get
            If _GlobalOptions Is Nothing Then
                _GlobalOptions = GlobalOptions.Create
            End If
            Return _GlobalOptions
        End Get

    End Property
    Public ReadOnly Property EmailServerOptions As EmailServerOptions
        Get
            If _EmailServerOptions Is Nothing Then
                _EmailServerOptions = EmailServerOptions.Create
            End If
            Return _EmailServerOptions
        End Get

    End Property

    Private _RulesSource As String
    Private _LastDirectory As String
    Private _WindowState As FormWindowState
    Private _WindowBounds As Rectangle

    Private _showHelpPanel As Boolean
    Private _showReferencesPanel As Boolean

    ''' <summary>
    ''' Every path property calls SharedConfig.Load before reading its value. Each get therefore
    ''' re-reads the shared configuration and reflects its current contents, at the cost of one load
    ''' per read.
    ''' </summary>
    Public ReadOnly Property RulesFile As String
        Get
            SharedConfig.Load()
            Return Me.SharedConfig.RulesFile

        End Get

    End Property

    Private _UnitsSource As String

    Public ReadOnly Property UnitsFile As String
        Get
            SharedConfig.Load()
            Return Me.SharedConfig.UnitsFile

        End Get

    End Property

    Private _StatsSource As String


    Public ReadOnly Property StatsFile As String
        Get
            SharedConfig.Load()
            Return Me.SharedConfig.StatsFile
        End Get
    End Property


    Private _GlobalScriptFile As String

    Public ReadOnly Property GlobalScriptFile As String
        Get
            SharedConfig.Load()
            Return Me.SharedConfig.GlobalScript
        End Get
    End Property


    Public ReadOnly Property SecurityFile As String
        Get
            Me.SharedConfig.Load()
            Return Me.SharedConfig.SecurityFile
        End Get
    End Property
    Public ReadOnly Property SecurityScript As String
        Get
            Me.SharedConfig.Load()
            Return Me.SharedConfig.SecurityScript
        End Get
    End Property

    Public ReadOnly Property InstallPath As String
        Get
            Me.SharedConfig.Load()
            Return Me.SharedConfig.installPath
        End Get
    End Property
    Public ReadOnly Property DefaultDataDirectory As String
        Get
            Me.SharedConfig.Load()
            Return Me.SharedConfig.DefaultDataPath
        End Get
    End Property
    ''' <summary>
    ''' AcceptChanges never writes LastDirectory, so a value set here lives only in this instance.
    ''' It is reset to empty whenever InitializeViewModel finds a Settings section.
    ''' </summary>
    Public Property LastDirectory As String
        Get
            Return _LastDirectory
        End Get
        Set(ByVal value As String)
            If _LastDirectory <> value Then
                _LastDirectory = value
                Me.OnPropertyChanged("LastDirectory")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Like the other setters here, this raises a notification only when the value actually
    ''' changes. Each notification saves the whole Settings section through the OnPropertyChanged
    ''' override.
    ''' </summary>
    Public Property ShowHelpPanel As Boolean
        Get
            Return _showHelpPanel
        End Get
        Set(ByVal value As Boolean)

            If Not _showHelpPanel = value Then
                _showHelpPanel = value
                Me.OnPropertyChanged("ShowHelpPanel")

            End If

        End Set
    End Property

    Public Property ShowReferencesPanel As Boolean
        Get
            Return _showReferencesPanel
        End Get
        Set(ByVal value As Boolean)

            If Not _showReferencesPanel = value Then
                _showReferencesPanel = value
                Me.OnPropertyChanged("ShowReferencesPanel")

            End If

        End Set
    End Property

    Public Property WindowState As FormWindowState
        Get
            Return _WindowState
        End Get
        Set(ByVal value As FormWindowState)

            If Not _WindowState = value Then
                _WindowState = value
                Me.OnPropertyChanged("WindowState")

            End If

        End Set
    End Property
    Public Property WindowBounds As Rectangle
        Get
            ' Rectangle.IsEmpty is true only when X, Y, Width and Height are all zero. For
            ' example, a Settings section missing all four window keys loads as 0,0,0,0 and is
            ' replaced here by 0,0,1024,768. This assignment bypasses the setter, so no save
            ' occurs.
            If _WindowBounds.IsEmpty Then
                _WindowBounds = Rectangle.FromLTRB(0, 0, 1024, 768)
            End If
            Return _WindowBounds
        End Get
        Set(ByVal value As Rectangle)

            If Not _WindowBounds = value Then
                _WindowBounds = value
                Me.OnPropertyChanged("WindowBounds")

            End If

        End Set
    End Property

    Private _recentFiles As List(Of String)
    ''' <summary>
    ''' The list is created lazily. Browsable(False) keeps it out of property grids.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property RecentFiles As List(Of String)
        Get
            If _recentFiles Is Nothing Then
                _recentFiles = New List(Of String)
            End If

            Return _recentFiles
        End Get
    End Property

    ''' <summary>
    ''' Get or Set the AuthenticateOnStartup Security Setting
    ''' </summary>
    Public Property AuthenticateOnStartup As Boolean
        Get
            ' No value is cached: each get and each set opens and disposes its own
            ' SecurityDataService. Setting the value raises no change notification, so
            ' AcceptChanges is not involved.
            Using service As New Com.SecurityDataService
                Return service.AuthenticateOnStartup
            End Using

        End Get
        Set(ByVal value As Boolean)

            Using service As New Com.SecurityDataService
                service.AuthenticateOnStartup = value
            End Using
        End Set

    End Property

    ''' <summary>
    ''' Get or Set the AuthenticationMode Security Setting
    ''' </summary>
    Public Property AuthenticationMode As Integer
        Get
            Using service As New Com.SecurityDataService
                Return service.AuthenticationMode
            End Using

        End Get
        Set(ByVal value As Integer)

            Using svc As New Com.SecurityDataService
                svc.AuthenticationMode = value
            End Using

        End Set

    End Property

    Private Sub InitializeViewModel()
        ' Config.Load re-reads the store, which lets RejectChanges pick up the saved values. If no
        ' Settings section exists, the fields keep their current values; on first construction
        ' that leaves the bounds empty, so WindowBounds supplies its default.
        Config.Load()

        'Load View Settings from the QW6Config File
        'These are independent  of the current Form
        'And control the ability for opening , reopenong
        'and saving form files to the disk
        If Config.HasSection("Settings") Then

            Dim section As ConfigSection = Config.GetSection("Settings")

            _LastDirectory = String.Empty
            ' Each value is stored as a string with "0" as the default. CInt converts it, and a
            ' stored value that is not numeric makes CInt throw.
            _WindowState = CInt(section.GetProperty("WindowState", CStr(0)))
            _WindowBounds.X = CInt(section.GetProperty("WindowLeft", CStr(0)))
            _WindowBounds.Y = CInt(section.GetProperty("WindowTop", CStr(0)))
            _WindowBounds.Width = CInt(section.GetProperty("WindowWidth", CStr(0)))
            _WindowBounds.Height = CInt(section.GetProperty("WindowHeight", CStr(0)))

            ' A missing key defaults to "True", so both panels are shown. Boolean.Parse accepts
            ' only True or False, ignoring case, and throws a FormatException on anything else.
            _showHelpPanel = Boolean.Parse(section.GetProperty("ShowHelpPanel", Boolean.TrueString))
            _showReferencesPanel = Boolean.Parse(section.GetProperty("ShowReferencesPanel", Boolean.TrueString))


        End If

        'Now Load the recent files list from the other user config
        LoadRecentFiles()

    End Sub
    ''' <summary>
    ''' Rebuilds RecentFiles from the stored section in enumeration order. Blank values and
    ''' case-insensitive duplicates are skipped, and loading stops at 20 entries. For example, File1
    ''' "a.frm", File2 "A.FRM" and File3 "" produce a one-item list.
    ''' </summary>
    Private Sub LoadRecentFiles()

        Me.RecentFiles.Clear()

        OpenAppConfig.Load()

        If OpenAppConfig.HasSection("RecentFiles") Then

            Dim rfs = OpenAppConfig.GetSection("RecentFiles")

            For Each prop As ConfigProperty In rfs
                Dim path As String = prop.Value

                If Not (String.IsNullOrWhiteSpace(path) OrElse Me.RecentFiles.Exists(Function(f) String.Equals(f, path, StringComparison.OrdinalIgnoreCase))) _
                    Then

                    Me.RecentFiles.Add(path)

                    If Me.RecentFiles.Count >= 20 Then
                        Exit Sub
                    End If

                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Removes case-insensitive duplicates a second time before writing. The section is deleted and
    ''' recreated rather than updated, so keys from a longer earlier list do not survive. For
    ''' example, shrinking the list from five to four entries drops File5.
    ''' </summary>
    Private Sub SaveRecentFiles()

        Dim rf As New List(Of String)

        For Each rfs As String In Me.RecentFiles

            If (Not rf.Contains(rfs, StringComparer.OrdinalIgnoreCase)) Then
                rf.Add(rfs)
            End If

        Next

        ' Save in recent file list.
        If OpenAppConfig.HasSection("RecentFiles") Then
            OpenAppConfig.RemoveSection("RecentFiles")
        End If
        Dim rfSection = OpenAppConfig.AddSection("RecentFiles")

        ' Keys are numbered from one and capped at twenty. For example, three entries are written
        ' as File1, File2 and File3.
        For i = 0 To Math.Min(rf.Count, 20) - 1
            rfSection.AddProperty("File" & CStr(i + 1), rf(i))
        Next

        OpenAppConfig.Save()

    End Sub

    ''' <summary>
    ''' Reloads first so the list written back is built from the stored state rather than the
    ''' in-memory copy. A blank path is ignored, and any exception is logged and swallowed.
    ''' </summary>
    Public Sub RemoveRecentFile(ByVal filePath As String)

        If Not String.IsNullOrWhiteSpace(filePath) Then

            Try

                Me.LoadRecentFiles()
                Me.RecentFiles.RemoveAll(Function(f) String.Equals(f, filePath, StringComparison.OrdinalIgnoreCase))
                Me.SaveRecentFiles()

            Catch ex As Exception
                _logger.LogError(ex, "[{name}], Error occurred removing recent file : {message}",
                                "RemoveRecentFile", ex.Message)
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Moves the path to the front of the list and trims the list to 20 entries. For example, [A,
    ''' B, C] plus "b" becomes [b, A, C], because the case-insensitive match on B is removed before
    ''' the insert. With 20 loaded entries, the insert makes 21 and RemoveRange drops the last one.
    ''' </summary>
    Public Sub AddRecentFile(ByVal filePath As String)

        If Not String.IsNullOrWhiteSpace(filePath) Then

            Try

                Me.LoadRecentFiles()
                Me.RecentFiles.RemoveAll(Function(f) String.Equals(f, filePath, StringComparison.OrdinalIgnoreCase))
                Me.RecentFiles.Insert(0, filePath)
                If Me.RecentFiles.Count > 20 Then
                    Me.RecentFiles.RemoveRange(20, Me.RecentFiles.Count - 20)
                End If

                Me.SaveRecentFiles()

            Catch ex As Exception
                _logger.LogError(ex, "[{name}], Error occurred adding recent file : {message}",
                                "AddRecentFile", ex.Message)
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Save setting in the Windows registry
    ''' </summary>
    Public Overrides Sub AcceptChanges()

        ' Runs after every property notification, so each individual change rewrites the full
        ' Settings section. Errors are only logged, so callers cannot tell whether a save failed.
        Try

            Config.Load()
            Dim section As ConfigSection

            If Config.HasSection("Settings") Then
                section = Config.GetSection("Settings")
            Else
                section = Config.AddSection("Settings")
            End If

            section.SetProperty("WindowState", CInt(Me.WindowState))
            ' Bounds are read through the WindowBounds property, so empty bounds are saved as the
            ' 1024x768 default.
            section.SetProperty("WindowLeft", CStr(Me.WindowBounds.Left))
            section.SetProperty("WindowTop", CStr(Me.WindowBounds.Top))
            section.SetProperty("WindowWidth", CStr(Me.WindowBounds.Width))
            section.SetProperty("WindowHeight", CStr(Me.WindowBounds.Height))

            ' Writes the literal "True" or "False" strings, which Boolean.Parse in
            ' InitializeViewModel reads back.
            section.SetProperty("ShowHelpPanel", CStr(IIf(_showHelpPanel, Boolean.TrueString, Boolean.FalseString)))
            section.SetProperty("ShowReferencesPanel", CStr(IIf(_showReferencesPanel, Boolean.TrueString, Boolean.FalseString)))

            Config.Save()

        Catch ex As Exception
            _logger.LogError(ex, "[{name}], Error occurred saving settings : {message}",
                            "AcceptChanges", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reloads the fields and the recent-file list directly from storage, so no notification and no
    ''' save fires, then calls SetOld.
    ''' </summary>
    Public Overrides Sub RejectChanges()

        'Reinitialize the SettingsViewModel from the Registry
        Me.InitializeViewModel()
        Me.SetOld()

    End Sub

    Private _config As QWAppConfig60.ConfigFile

    ''' <summary>
    ''' Config is created lazily with product "QW6" and the running assembly's product name as the
    ''' application name. It holds the Settings section read and written above.
    ''' </summary>
    Private ReadOnly Property Config As ConfigFile
        Get

            If _config Is Nothing Then

                _config = New ConfigFile
                _config.Writer = New CurrentUserConfigWriter
                _config.Reader = New CurrentUserConfigReader
                _config.ProductName = "QW6"
                _config.ApplicationName = My.Application.Info.ProductName

            End If

            Return Me._config

        End Get
    End Property

    Private _openAppConfig As ConfigFile
    ''' <summary>
    ''' Uses the same product name as Config but the fixed application name "QWDLG60". The
    ''' recent-file list is therefore stored apart from the Settings section.
    ''' </summary>
    Private ReadOnly Property OpenAppConfig As ConfigFile
        Get

            If _openAppConfig Is Nothing Then

                _openAppConfig = New ConfigFile
                _openAppConfig.Writer = New CurrentUserConfigWriter
                _openAppConfig.Reader = New CurrentUserConfigReader
                _openAppConfig.ProductName = "QW6"
                _openAppConfig.ApplicationName = "QWDLG60"

            End If

            Return Me._openAppConfig

        End Get
    End Property


    Private _sharedConfig As SharedConfig
    ''' <summary>
    ''' Created lazily with only ProductName set, and reloaded by each path property before use.
    ''' </summary>
    Private ReadOnly Property SharedConfig As SharedConfig
        Get

            If _sharedConfig Is Nothing Then

                _sharedConfig = New SharedConfig()
                _sharedConfig.ProductName = "QW6"

            End If

            Return Me._sharedConfig

        End Get
    End Property

    ''' <summary>
    ''' Every notification from this class, including LastDirectory and WindowBounds changes, saves
    ''' the Settings section immediately after the base class raises the event.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(propertyName As String)
        MyBase.OnPropertyChanged(propertyName)
        Me.AcceptChanges()

    End Sub


    Private _disposed As Boolean

    ''' <summary>
    ''' Pulls the saved bounds onto the given desktop. A left or top edge lying outside the desktop
    ''' is moved to the desktop's edge, and a width or height larger than the desktop is shrunk to
    ''' fit. Position and size are checked separately. For example, on a 0,0,1920,1080 desktop,
    ''' bounds 2500,100,2000,800 become 0,100,1920,800, while 1800,100,400,800 is left unchanged.
    ''' </summary>
    Public Sub ValidateWindowBounds(ByVal desktop As Rectangle)

        With Me.WindowBounds
            Dim left As Integer = .Left
            Dim top As Integer = .Top
            Dim width As Integer = .Width
            Dim height As Integer = .Height

            If (left < desktop.Left Or left > desktop.Right) Then
                left = desktop.Left
            End If

            If (top < desktop.Top Or top > desktop.Bottom) Then
                top = desktop.Top
            End If

            If (width > desktop.Width) Then
                width = desktop.Width
            End If

            If (height > desktop.Height) Then
                height = desktop.Height
            End If

            ' Assigning through the property saves only if the rectangle actually changed.
            Me.WindowBounds = New Rectangle(left, top, width, height)
        End With

    End Sub


End Class
