''' <summary>
''' Settings for one view. Collection properties are read-only and created on first read, so
''' they are never Nothing; callers fill them in place rather than assigning new lists.
''' </summary>
Public Class ViewSchemaModel

#Region "Properties"

    ''' <summary>
    ''' Backing fields stay Nothing until their property is first read.
    ''' </summary>
    Private _Rules As List(Of String)
    Private _Statistics As Dictionary(Of Integer, Integer)
    Private _Fields As List(Of ViewFieldSchemaModel)
    Private _Filters As List(Of ViewFilterModel)
    Private _Sort As List(Of ViewSortModel)
    Private _SubtotalFields As List(Of Integer)

    ''' <summary>
    ''' View ID.
    ''' </summary>
    Public Property ID As Integer

    ''' <summary>
    ''' View Settings Filename.
    ''' </summary>
    Public Property FileName As String

    ''' <summary>
    ''' Settings file version
    ''' </summary>
    Public Property Version As Double

    ''' <summary>
    ''' Gets or sets the title for the template.
    ''' </summary>
    Public Property Title As String

    ''' <summary>
    ''' Collection of overrides for the classes on the template. 
    ''' </summary>
    ''' <remarks>
    ''' An array of strings to override each class, example:
    ''' Rules(0) = "RepDataHelper.clsQWView.IntervalStart;DefaultDate=start of minute"
    ''' </remarks>
    Public ReadOnly Property Rules As List(Of String)
        Get
            ' Every read returns the same list, so changes made through it are kept on the
            ' model.
            If _Rules Is Nothing Then
                _Rules = New List(Of String)
            End If
            Return _Rules
        End Get
    End Property

    ''' <summary>
    ''' Sort By.
    ''' </summary>
    Public ReadOnly Property Sort As List(Of ViewSortModel)
        Get
            ' Entries keep the order in which they were added.
            If _Sort Is Nothing Then
                _Sort = New List(Of ViewSortModel)
            End If
            Return _Sort
        End Get
    End Property

    ''' <summary>
    ''' Duplicate field IDs are not rejected.
    ''' </summary>
    Public ReadOnly Property SubtotalFields As List(Of Integer)
        Get
            If _SubtotalFields Is Nothing Then
                _SubtotalFields = New List(Of Integer)
            End If
            Return _SubtotalFields
        End Get
    End Property

    ''' <summary>
    ''' Date Filter Option
    ''' </summary>
    Public Property FilterType As Integer

    ''' <summary>
    ''' Date Filter From Option
    ''' </summary>
    Public Property FilterFromType As Integer

    ''' <summary>
    ''' Custom date / dateTime From 
    ''' </summary>
    Public Property FilterFromDateTime As String

    ''' <summary>
    ''' Date Filter To Option
    ''' </summary>
    Public Property FilterToType As Integer

    ''' <summary>
    ''' Custom date / dateTime To 
    ''' </summary>
    Public Property FilterToDateTime As String

    ''' <summary>
    ''' Whether data is summarized by seconds, minutes, hourly etc.
    ''' </summary>
    Public Property SummarizeBy As Integer

    ''' <summary>
    ''' Custom view interval.
    ''' </summary>
    Public Property SummarizeByInterval As String

    ''' <summary>
    ''' Whether alarm variables should extend to bottom of summary interval.
    ''' </summary>
    Public Property SummarizeByCalculatesAlarms As Boolean

    ''' <summary>
    ''' View option to include null rows for each interval which contain no data.
    ''' </summary>
    Public Property IncludeNullIntervals As Boolean

    Public Property IncludeNullPivots As Boolean

    ''' <summary>
    ''' shift duration in minutes.
    ''' </summary>
    Public Property ShiftDuration As Integer

    ''' <summary>
    ''' Shift start.
    ''' </summary>
    Public Property ShiftStart As String

    ''' <summary>
    ''' Week View start day String Constant.
    ''' </summary>
    Public Property WeekStart As Integer

    ''' <summary>
    ''' Year View start month String Constant.
    ''' </summary>
    Public Property YearStart As Integer

    ''' <summary>
    ''' Table to show when data close is pressed.
    ''' </summary>
    Public Property ReturnScreen As Integer

    ''' <summary>
    ''' Remove empty cols.
    ''' </summary>
    Public Property ExcludeEmpty As Boolean

    ''' <summary>
    ''' Report View Print type.
    ''' </summary>
    Public Property ReportType As Integer

    ''' <summary>
    ''' Report View Header name.
    ''' </summary>
    Public Property ReportHeader As String

    ''' <summary>
    ''' Report View Footer name.
    ''' </summary>
    Public Property ReportFooter As String

    ''' <summary>
    ''' Report View numeric variables only.
    ''' </summary>
    Public Property ReportNumericOnly As Boolean

    ''' <summary>
    ''' Report View detail.
    ''' </summary>
    Public Property ReportIncludeDetail As Boolean

    ''' <summary>
    ''' Report View column headings.
    ''' </summary>
    Public Property ReportIncludeCols As Boolean

    ''' <summary>
    ''' Report View Stats.
    ''' </summary>
    Public Property ReportIncludeStats As Boolean

    ''' <summary>
    ''' Report View Filter.
    ''' </summary>
    Public Property ReportIncludeFilter As Boolean

    ''' <summary>
    ''' Report View header type.
    ''' </summary>
    Public Property ReportHeaderType As Boolean

    ''' <summary>
    ''' Amounts and units are kept as text and are not parsed or checked here.
    ''' </summary>
    Public Property BackwardAmount As String

    Public Property BackwardUnits As String

    Public Property ForwardAmount As String

    Public Property ForwardUnits As String

    ''' <summary>
    ''' Keys are unique. Add with an existing key throws, while assigning through the indexer
    ''' overwrites.
    ''' </summary>
    Public ReadOnly Property Statistics As Dictionary(Of Integer, Integer)
        Get
            If _Statistics Is Nothing Then
                _Statistics = New Dictionary(Of Integer, Integer)
            End If
            Return _Statistics
        End Get
    End Property

    ''' <summary>
    ''' Same lazy creation as Rules.
    ''' </summary>
    Public ReadOnly Property Fields As List(Of ViewFieldSchemaModel)
        Get
            If _Fields Is Nothing Then
                _Fields = New List(Of ViewFieldSchemaModel)
            End If
            Return _Fields
        End Get
    End Property

    ''' <summary>
    ''' Rows keep the order in which they were added.
    ''' </summary>
    Public ReadOnly Property Filters As List(Of ViewFilterModel)
        Get
            If _Filters Is Nothing Then
                _Filters = New List(Of ViewFilterModel)
            End If
            Return _Filters
        End Get
    End Property

#End Region

End Class
