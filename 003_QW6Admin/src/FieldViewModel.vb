Imports System.ComponentModel
Imports System.Drawing.Design
Imports Lorvilor.QualityWindow.Models
Imports Lorvilor.QualityWindow.Models.Constants

''' <summary>
''' View model for one variable (field) of an application, shown in the variable and grid views.
''' Edits go to a working copy of the model; AcceptChanges makes that copy the model and
''' RejectChanges reloads it. Each change is recorded in the application's undo engine.
''' </summary>
Public Class FieldViewModel
    Inherits BaseViewModel
    Implements ICloneable

    ''' <summary>
    ''' The accepted state of the variable, returned by GetModel; only the constructor and
    ''' AcceptChanges assign it, so edits made through the properties do not reach it until
    ''' AcceptChanges runs.
    ''' </summary>
    Private _Model As FieldSchemaModel
    ''' <summary>
    ''' The working copy that every property reads and writes; it is a separate clone, so
    ''' RejectChanges can rebuild it from _Model and drop the edits made since the last accept.
    ''' </summary>
    Private _Data As FieldSchemaModel
    ''' <summary>
    ''' Filled by RefreshReferences, which any variable of the same application can run; that method
    ''' clears and refills this list on every variable, not just on the one that called it.
    ''' </summary>
    Private _References As New List(Of ReferenceViewModel)

    ''' <summary>
    ''' A blank variable gets a new model, so _Model and _Data both exist before any property is
    ''' read.
    ''' </summary>
    Public Sub New()
        Me.New(New FieldSchemaModel)
    End Sub

    ''' <summary>
    ''' The given model is kept by reference as the accepted state, and the working copy starts as a
    ''' clone of it.
    ''' </summary>
    Public Sub New(model As FieldSchemaModel)
        _Model = model
        _Data = CType(model.Clone, FieldSchemaModel)
    End Sub

#Region "Properties"

    <ResDisplayName("FieldVarNoDisplayName"), ResDescription("FieldVarNoDescription"), HelpContext("FieldVarNo"), [ReadOnly](True)>
    Public Property VariableNumber As Integer
        Get
            ' The setter skips BeginChange, so renumbering raises no PropertyChanging and adds no
            ' undo unit, but OnPropertyChanged still runs and can mark the application modified;
            ' the ReadOnly attribute only limits the property grid, not code.
            Return _Data.VariableNumber
        End Get
        Set(value As Integer)
            ' Numbering follows the list position, so it records no undo unit.
            If _Data.VariableNumber <> value Then _Data.VariableNumber = value : OnPropertyChanged(NameOf(VariableNumber))
        End Set
    End Property

    <ResDisplayName("FieldNameDisplayName"), ResDescription("FieldNameDescription"), HelpContext("FieldName")>
    Public Property Name As String
        Get
            Return _Data.Name
        End Get
        Set(value As String)
            ' Each setter follows the same order: BeginChange compares the values, and on a change
            ' it adds the undo unit and raises PropertyChanging while _Data still holds the old
            ' value; only then is the new value written and PropertyChanged raised.
            If BeginChange(_Data.Name, value, NameOf(Name)) Then _Data.Name = value : OnPropertyChanged(NameOf(Name))
        End Set
    End Property

    <ResDisplayName("FieldTypeDisplayName"), ResDescription("FieldTypeDescription"), HelpContext("FieldType")>
    Public Property Type As FieldType
        Get
            Return _Data.Type
        End Get
        Set(value As FieldType)
            ' A change of type also rebuilds the references in OnPropertyChanged, because the type
            ' of a variable decides whether its lookup, range or calculation pointer counts.
            If BeginChange(_Data.Type, value, NameOf(Type)) Then _Data.Type = value : OnPropertyChanged(NameOf(Type))
        End Set
    End Property

    <ResDisplayName("FieldLengthDisplayName"), ResDescription("FieldLengthDescription"), HelpContext("FieldLength")>
    Public Property Length As Integer
        Get
            Return _Data.Length
        End Get
        Set(value As Integer)
            If BeginChange(_Data.Length, value, NameOf(Length)) Then _Data.Length = value : OnPropertyChanged(NameOf(Length))
        End Set
    End Property

    <ResDisplayName("FieldDecimalsDisplayName"), ResDescription("FieldDecimalsDescription"), HelpContext("FieldDecimals")>
    Public Property Decimals As Integer
        Get
            Return _Data.Decimals
        End Get
        Set(value As Integer)
            If BeginChange(_Data.Decimals, value, NameOf(Decimals)) Then _Data.Decimals = value : OnPropertyChanged(NameOf(Decimals))
        End Set
    End Property

    <ResDisplayName("FieldDisplayLengthDisplayName"), ResDescription("FieldDisplayLengthDescription"), HelpContext("FieldDisplayLength")>
    Public Property DisplayLength As Integer
        Get
            Return _Data.DisplayLength
        End Get
        Set(value As Integer)
            If BeginChange(_Data.DisplayLength, value, NameOf(DisplayLength)) Then _Data.DisplayLength = value : OnPropertyChanged(NameOf(DisplayLength))
        End Set
    End Property

    <ResDisplayName("FieldCategoryDisplayName"), ResDescription("FieldCategoryDescription"), HelpContext("FieldCategory")>
    Public Property Category As String
        Get
            Return _Data.Category
        End Get
        Set(value As String)
            If BeginChange(_Data.Category, value, NameOf(Category)) Then _Data.Category = value : OnPropertyChanged(NameOf(Category))
        End Set
    End Property

    <ResDisplayName("FieldCrossReferenceDisplayName"), ResDescription("FieldCrossReferenceDescription"), HelpContext("FieldCrossReference")>
    Public Property CrossReference As String
        Get
            Return _Data.CrossReference
        End Get
        Set(value As String)
            If BeginChange(_Data.CrossReference, value, NameOf(CrossReference)) Then _Data.CrossReference = value : OnPropertyChanged(NameOf(CrossReference))
        End Set
    End Property

    <ResDisplayName("FieldReportTypeDisplayName"), ResDescription("FieldReportTypeDescription"), HelpContext("FieldReportType"), TypeConverter(GetType(ReportTypeTypeConverter))>
    Public Property ReportType As ReportType
        Get
            Return _Data.ReportType
        End Get
        Set(value As ReportType)
            If BeginChange(_Data.ReportType, value, NameOf(ReportType)) Then _Data.ReportType = value : OnPropertyChanged(NameOf(ReportType))
        End Set
    End Property

    <ResDisplayName("FieldUnitsDisplayName"), ResDescription("FieldUnitsDescription"), HelpContext("FieldUnits"), TypeConverter(GetType(UnitsTypeConverter))>
    Public Property Units As String
        Get
            Return _Data.Units
        End Get
        Set(value As String)
            If BeginChange(_Data.Units, value, NameOf(Units)) Then _Data.Units = value : OnPropertyChanged(NameOf(Units))
        End Set
    End Property

    <ResDisplayName("FieldRequiredDisplayName"), ResDescription("FieldRequiredDescription"), HelpContext("FieldRequired")>
    Public Property Required As Boolean
        Get
            Return _Data.Required
        End Get
        Set(value As Boolean)
            If BeginChange(_Data.Required, value, NameOf(Required)) Then _Data.Required = value : OnPropertyChanged(NameOf(Required))
        End Set
    End Property

    <ResDisplayName("FieldUpperCaseDisplayName"), ResDescription("FieldUpperCaseDescription"), HelpContext("FieldUpperCase")>
    Public Property UpperCase As Boolean
        Get
            Return _Data.UpperCase
        End Get
        Set(value As Boolean)
            If BeginChange(_Data.UpperCase, value, NameOf(UpperCase)) Then _Data.UpperCase = value : OnPropertyChanged(NameOf(UpperCase))
        End Set
    End Property

    <ResDisplayName("FieldProtectedDisplayName"), ResDescription("FieldProtectedDescription"), HelpContext("FieldProtected")>
    Public Property [Protected] As Boolean
        Get
            Return _Data.Protected
        End Get
        Set(value As Boolean)
            If BeginChange(_Data.Protected, value, NameOf([Protected])) Then _Data.Protected = value : OnPropertyChanged(NameOf([Protected]))
        End Set
    End Property

    Public Property QuickJump As Boolean
        Get
            Return _Data.QuickJump
        End Get
        Set(value As Boolean)
            If BeginChange(_Data.QuickJump, value, NameOf(QuickJump)) Then _Data.QuickJump = value : OnPropertyChanged(NameOf(QuickJump))
        End Set
    End Property

    <ResDisplayName("FieldSampleDisplayName"), ResDescription("FieldSampleDescription"), HelpContext("FieldSample")>
    Public Property Sample As Integer
        Get
            Return _Data.Sample
        End Get
        Set(value As Integer)
            If BeginChange(_Data.Sample, value, NameOf(Sample)) Then _Data.Sample = value : OnPropertyChanged(NameOf(Sample))
        End Set
    End Property

    <ResDisplayName("FieldTargetMethodDisplayName"), ResDescription("FieldTargetMethodDescription"), HelpContext("FieldTargetMethod")>
    Public Property TargetMethod As TargetMethod
        Get
            Return _Data.TargetMethod
        End Get
        Set(value As TargetMethod)
            If BeginChange(_Data.TargetMethod, value, NameOf(TargetMethod)) Then _Data.TargetMethod = value : OnPropertyChanged(NameOf(TargetMethod))
        End Set
    End Property

    <ResDisplayName("FieldLimitMethodDisplayName"), ResDescription("FieldLimitMethodDescription"), HelpContext("FieldLimitMethod")>
    Public Property LimitMethod As LimitMethod
        Get
            Return _Data.LimitMethod
        End Get
        Set(value As LimitMethod)
            If BeginChange(_Data.LimitMethod, value, NameOf(LimitMethod)) Then _Data.LimitMethod = value : OnPropertyChanged(NameOf(LimitMethod))
        End Set
    End Property

    <ResDisplayName("FieldUpperSpecDisplayName"), ResDescription("FieldUpperSpecDescription"), HelpContext("FieldUpperSpec"), Editor(GetType(ControlLimitEditor), GetType(UITypeEditor))>
    Public Property USL As ZoneLimitViewModel
        Get
            ' The limit is stored as text, so each read parses the stored string and each write
            ' stores value?.ToString; assigning Nothing stores Nothing.
            Return ZoneLimitViewModel.Parse(_Data.USL)
        End Get
        Set(value As ZoneLimitViewModel)
            ' The comparison is on the text form, so assigning a different ZoneLimitViewModel with
            ' the same ToString counts as no change and records no undo unit.
            If BeginChange(_Data.USL, value?.ToString, NameOf(USL)) Then _Data.USL = value?.ToString : OnPropertyChanged(NameOf(USL))
        End Set
    End Property

    <ResDisplayName("FieldUpperControlDisplayName"), ResDescription("FieldUpperControlDescription"), HelpContext("FieldUpperControl"), Editor(GetType(ControlLimitEditor), GetType(UITypeEditor))>
    Public Property UCL As ZoneLimitViewModel
        Get
            Return ZoneLimitViewModel.Parse(_Data.UCL)
        End Get
        Set(value As ZoneLimitViewModel)
            If BeginChange(_Data.UCL, value?.ToString, NameOf(UCL)) Then _Data.UCL = value?.ToString : OnPropertyChanged(NameOf(UCL))
        End Set
    End Property

    <ResDisplayName("FieldUpperWarningDisplayName"), ResDescription("FieldUpperWarningDescription"), HelpContext("FieldUpperWarning"), Editor(GetType(WarningLimitEditor), GetType(UITypeEditor))>
    Public Property UWL As ZoneLimitViewModel
        Get
            Return ZoneLimitViewModel.Parse(_Data.UWL)
        End Get
        Set(value As ZoneLimitViewModel)
            If BeginChange(_Data.UWL, value?.ToString, NameOf(UWL)) Then _Data.UWL = value?.ToString : OnPropertyChanged(NameOf(UWL))
        End Set
    End Property

    <ResDisplayName("FieldTargetDisplayName"), ResDescription("FieldTargetDescription"), HelpContext("FieldTarget"), Editor(GetType(TargetLimitEditor), GetType(UITypeEditor))>
    Public Property TGT As ZoneLimitViewModel
        Get
            Return ZoneLimitViewModel.Parse(_Data.TGT)
        End Get
        Set(value As ZoneLimitViewModel)
            If BeginChange(_Data.TGT, value?.ToString, NameOf(TGT)) Then _Data.TGT = value?.ToString : OnPropertyChanged(NameOf(TGT))
        End Set
    End Property

    <ResDisplayName("FieldLowerWarningDisplayName"), ResDescription("FieldLowerWarningDescription"), HelpContext("FieldLowerWarning"), Editor(GetType(WarningLimitEditor), GetType(UITypeEditor))>
    Public Property LWL As ZoneLimitViewModel
        Get
            Return ZoneLimitViewModel.Parse(_Data.LWL)
        End Get
        Set(value As ZoneLimitViewModel)
            If BeginChange(_Data.LWL, value?.ToString, NameOf(LWL)) Then _Data.LWL = value?.ToString : OnPropertyChanged(NameOf(LWL))
        End Set
    End Property

    <ResDisplayName("FieldLowerControlDisplayName"), ResDescription("FieldLowerControlDescription"), HelpContext("FieldLowerControl"), Editor(GetType(ControlLimitEditor), GetType(UITypeEditor))>
    Public Property LCL As ZoneLimitViewModel
        Get
            Return ZoneLimitViewModel.Parse(_Data.LCL)
        End Get
        Set(value As ZoneLimitViewModel)
            If BeginChange(_Data.LCL, value?.ToString, NameOf(LCL)) Then _Data.LCL = value?.ToString : OnPropertyChanged(NameOf(LCL))
        End Set
    End Property

    <ResDisplayName("FieldLowerSpecDisplayName"), ResDescription("FieldLowerSpecDescription"), HelpContext("FieldLowerSpec"), Editor(GetType(ControlLimitEditor), GetType(UITypeEditor))>
    Public Property LSL As ZoneLimitViewModel
        Get
            Return ZoneLimitViewModel.Parse(_Data.LSL)
        End Get
        Set(value As ZoneLimitViewModel)
            If BeginChange(_Data.LSL, value?.ToString, NameOf(LSL)) Then _Data.LSL = value?.ToString : OnPropertyChanged(NameOf(LSL))
        End Set
    End Property

    <ResDisplayName("FieldMaxValueDisplayName"), ResDescription("FieldMaximumValueDescription"), HelpContext("FieldMaximumValue"), TypeConverter(GetType(MinMaxTypeConverter))>
    Public Property MaximumValue As Double
        Get
            Return _Data.MaximumValue
        End Get
        Set(value As Double)
            ' Object.Equals on boxed Doubles compares by value and treats NaN as equal to NaN, so
            ' writing NaN over NaN is not a change.
            If BeginChange(_Data.MaximumValue, value, NameOf(MaximumValue)) Then _Data.MaximumValue = value : OnPropertyChanged(NameOf(MaximumValue))
        End Set
    End Property

    <ResDisplayName("FieldMinValueDisplayName"), ResDescription("FieldMinimumValueDescription"), HelpContext("FieldMinimumValue"), TypeConverter(GetType(MinMaxTypeConverter))>
    Public Property MinimumValue As Double
        Get
            Return _Data.MinimumValue
        End Get
        Set(value As Double)
            If BeginChange(_Data.MinimumValue, value, NameOf(MinimumValue)) Then _Data.MinimumValue = value : OnPropertyChanged(NameOf(MinimumValue))
        End Set
    End Property

    <ResDisplayName("FieldCalculationDisplayName"), ResDescription("FieldCalculationDescription"), HelpContext("FieldCalculation")>
    Public Property Calculation As String
        Get
            Return _Data.Calculation
        End Get
        Set(value As String)
            If BeginChange(_Data.Calculation, value, NameOf(Calculation)) Then _Data.Calculation = value : OnPropertyChanged(NameOf(Calculation))
        End Set
    End Property

    <ResDisplayName("FieldAvgCountDisplayName"), ResDescription("FieldAverageCountDescription"), HelpContext("FieldAverageCount")>
    Public Property AverageCount As Integer
        Get
            Return _Data.AverageCount
        End Get
        Set(value As Integer)
            If BeginChange(_Data.AverageCount, value, NameOf(AverageCount)) Then _Data.AverageCount = value : OnPropertyChanged(NameOf(AverageCount))
        End Set
    End Property

    ''' <summary>
    ''' The variable number of the field a lookup reads; 0 when none. Never Nothing on read.
    ''' </summary>
    <ResDisplayName("FieldLookupFieldDisplayName"), ResDescription("FieldLookupFieldDescription"), HelpContext("FieldLookupField"), TypeConverter(GetType(FieldMemberTypeConverter))>
    Public Property LookupField As Integer?
        Get
            ' The stored Integer widens to Integer?, so a read always yields a value, 0 when no
            ' field is set.
            Return _Data.LookupField
        End Get
        Set(value As Integer?)
            ' Nothing becomes 0 before the comparison: with 0 stored, assigning Nothing is no
            ' change; with 5 stored, assigning Nothing stores 0 and adds an undo unit.
            If BeginChange(_Data.LookupField, value.GetValueOrDefault, NameOf(LookupField)) Then _Data.LookupField = value.GetValueOrDefault : OnPropertyChanged(NameOf(LookupField))
        End Set
    End Property

    <ResDisplayName("FieldRangeFieldDisplayName"), ResDescription("FieldRangeFieldDescription"), HelpContext("FieldRangeField"), TypeConverter(GetType(NumericFieldMemberTypeConverter))>
    Public Property RangeField As Integer?
        Get
            Return _Data.RangeField
        End Get
        Set(value As Integer?)
            ' Like LookupField, Nothing is stored as 0, and the change also triggers
            ' RefreshReferences in OnPropertyChanged.
            If BeginChange(_Data.RangeField, value.GetValueOrDefault, NameOf(RangeField)) Then _Data.RangeField = value.GetValueOrDefault : OnPropertyChanged(NameOf(RangeField))
        End Set
    End Property

    <ResDisplayName("FieldPopupFileDisplayName"), ResDescription("FieldPopupFileDescription"), HelpContext("FieldPopupFile"), Editor(GetType(PopupFileNameTypeEditor), GetType(UITypeEditor))>
    Public Property PopupFile As String
        Get
            Return _Data.PopupFile
        End Get
        Set(value As String)
            If BeginChange(_Data.PopupFile, value, NameOf(PopupFile)) Then _Data.PopupFile = value : OnPropertyChanged(NameOf(PopupFile))
        End Set
    End Property

    <ResDisplayName("FieldPopupKeyDisplayName"), ResDescription("FieldPopupKeyDescription"), HelpContext("FieldPopupKey")>
    Public Property KeyID As Integer
        Get
            Return _Data.KeyID
        End Get
        Set(value As Integer)
            If BeginChange(_Data.KeyID, value, NameOf(KeyID)) Then _Data.KeyID = value : OnPropertyChanged(NameOf(KeyID))
        End Set
    End Property

    <ResDisplayName("FieldCompDataDisplayName"), ResDescription("FieldCompDataDescription"), HelpContext("FieldCompData")>
    Public Property CompanionDataField As Integer
        Get
            Return _Data.CompanionDataField
        End Get
        Set(value As Integer)
            If BeginChange(_Data.CompanionDataField, value, NameOf(CompanionDataField)) Then _Data.CompanionDataField = value : OnPropertyChanged(NameOf(CompanionDataField))
        End Set
    End Property

    <ResDisplayName("FieldRulesDisplayName"), ResDescription("FieldRulesDescription"), HelpContext("FieldRules")>
    Public Property Rules As String
        Get
            Return _Data.Rules
        End Get
        Set(value As String)
            If BeginChange(_Data.Rules, value, NameOf(Rules)) Then _Data.Rules = value : OnPropertyChanged(NameOf(Rules))
        End Set
    End Property

    <ResDisplayName("FieldInputFileDisplayName"), ResDescription("FieldInputFileDescription"), HelpContext("FieldInputFile"), Editor(GetType(InputOutputEditor), GetType(UITypeEditor))>
    Public Property InputFile As String
        Get
            Return _Data.InputFile
        End Get
        Set(value As String)
            If BeginChange(_Data.InputFile, value, NameOf(InputFile)) Then _Data.InputFile = value : OnPropertyChanged(NameOf(InputFile))
        End Set
    End Property

    <ResDisplayName("FieldOutputFileDisplayName"), ResDescription("FieldOutputFileDescription"), HelpContext("FieldOutputFile"), Editor(GetType(InputOutputEditor), GetType(UITypeEditor))>
    Public Property OutputFile As String
        Get
            Return _Data.OutputFile
        End Get
        Set(value As String)
            If BeginChange(_Data.OutputFile, value, NameOf(OutputFile)) Then _Data.OutputFile = value : OnPropertyChanged(NameOf(OutputFile))
        End Set
    End Property

    Public Property Relation As String
        Get
            Return _Data.Relation
        End Get
        Set(value As String)
            If BeginChange(_Data.Relation, value, NameOf(Relation)) Then _Data.Relation = value : OnPropertyChanged(NameOf(Relation))
        End Set
    End Property

    <ResDisplayName("FieldHelpFileDisplayName"), ResDescription("FieldHelpFileDescription"), HelpContext("FieldHelpFile"), Editor(GetType(HelpFileEditor), GetType(UITypeEditor))>
    Public Property HelpFile As String
        Get
            Return _Data.HelpFile
        End Get
        Set(value As String)
            If BeginChange(_Data.HelpFile, value, NameOf(HelpFile)) Then _Data.HelpFile = value : OnPropertyChanged(NameOf(HelpFile))
        End Set
    End Property

    Public Property FormatString As String
        Get
            Return _Data.FormatString
        End Get
        Set(value As String)
            If BeginChange(_Data.FormatString, value, NameOf(FormatString)) Then _Data.FormatString = value : OnPropertyChanged(NameOf(FormatString))
        End Set
    End Property

    ''' <summary>
    ''' The named extra values of the field (XREF, CATEGORY and the application's own names).
    ''' </summary>
    <Browsable(False)>
    Public Property Properties As Dictionary(Of String, String)
        Get
            Return _Data.Properties
        End Get
        Set(value As Dictionary(Of String, String))
            ' For a dictionary, Object.Equals compares references, so assigning the same instance
            ' again is never a change; edits made to the returned dictionary go straight into
            ' _Data with no undo unit and no notification.
            If BeginChange(_Data.Properties, value, NameOf(Properties)) Then _Data.Properties = value : OnPropertyChanged(NameOf(Properties))
        End Set
    End Property

    <[ReadOnly](True)>
    Public ReadOnly Property ID As Integer
        Get
            ' Clone sets FieldID to -1, so a copy that has not been given an ID yet reads -1 here.
            Return _Data.FieldID
        End Get
    End Property

    ''' <summary>
    ''' Set through SetIndex and copied by Clone; CanRemove depends on it.
    ''' </summary>
    <Browsable(False)>
    Public Property Index As Integer

    ''' <summary>
    ''' Gives the undo engine, the modified flag and the field list that references are built from;
    ''' while it is Nothing, edits record no undo unit and RefreshReferences does nothing.
    ''' </summary>
    <Browsable(False)>
    Public Property Application As ApplicationViewModel

    <Browsable(False)>
    Public ReadOnly Property Popup As PopupViewModel
        Get
            ' Each read wraps _Data.Popup in a new PopupViewModel.
            Return If(_Data.Popup Is Nothing, Nothing, New PopupViewModel(_Data.Popup))
        End Get
    End Property

    ''' <summary>
    ''' The other variables that point at this one (lookup, range or calculation), as of the last
    ''' RefreshReferences.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property References As List(Of ReferenceViewModel)
        Get
            ' The same list instance is returned every time, and RefreshReferences clears it and
            ' refills it in place, so holders see the latest contents.
            Return _References
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property IsNumericField As Boolean
        Get
            ' Average, Range and Calculated count as numeric along with Numeric; Lookup and the
            ' other types do not.
            Return Type = FieldType.Numeric OrElse Type = FieldType.Average OrElse Type = FieldType.Range OrElse Type = FieldType.Calculated
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Raises PropertyChanging (recording the undo unit) and returns True when the value differs.
    ''' </summary>
    Private Function BeginChange(Of T)(current As T, value As T, propertyName As String) As Boolean
        ' Object.Equals handles Nothing on either side and compares boxed values and strings by
        ' content, so "A" over "A" returns False and raises nothing, while "" over Nothing counts
        ' as a change.
        If Object.Equals(current, value) Then Return False
        ' Raised before the caller writes the new value, so the undo unit and the PropertyChanging
        ' handlers run while the old value is still in place.
        OnPropertyChanging(propertyName)
        Return True
    End Function

    Protected Overrides Sub OnPropertyChanging(propertyName As String)
        ' The undo unit is added before the base event is raised; a clone keeps its source's
        ' Application, so edits on a copy are recorded in that application's undo engine too.
        If Application IsNot Nothing Then Application.UndoEngine.AddUnit(Me, propertyName)
        MyBase.OnPropertyChanging(propertyName)
    End Sub

    Protected Overrides Sub OnPropertyChanged(propertyName As String)
        ' The base event is raised first, then references are rebuilt, then the application is
        ' marked modified.
        MyBase.OnPropertyChanged(propertyName)
        ' These four properties decide which variables point at which; RefreshReferences rebuilds
        ' the lists of all variables, with one check for every pair, so a field list of n items
        ' costs n×n checks per change.
        If propertyName = NameOf(LookupField) OrElse propertyName = NameOf(RangeField) OrElse propertyName = NameOf(Calculation) OrElse propertyName = NameOf(Type) Then RefreshReferences()
        ' An edit of one of the application's variables (not of a copy taken from it) changes the application.
        If Application?.Fields.Contains(Me) Then Application.SetModified()
    End Sub

    ''' <summary>
    ''' Sets the index with no undo unit and no change notification.
    ''' </summary>
    Public Sub SetIndex(index As Integer)
        Me.Index = index
    End Sub

    ''' <summary>
    ''' The Set methods rewrite a pointer after renumbering, without an undo unit.
    ''' </summary>
    Public Sub SetLookupField(value As Integer)
        ' Bypasses BeginChange, so there is no equality test and no undo unit; OnPropertyChanged
        ' still rebuilds references and can mark the application modified.
        _Data.LookupField = value
        OnPropertyChanged(NameOf(LookupField))
    End Sub

    Public Sub SetRangeField(value As Integer)
        _Data.RangeField = value
        OnPropertyChanged(NameOf(RangeField))
    End Sub

    ''' <summary>
    ''' Like SetLookupField, the new calculation text replaces the old one without an undo unit,
    ''' then references are rebuilt.
    ''' </summary>
    Public Sub SetCalculation(value As String)
        _Data.Calculation = value
        OnPropertyChanged(NameOf(Calculation))
    End Sub

    Public Function GetModel() As FieldSchemaModel
        ' Returns the accepted model, not the working copy; edits made since the last
        ' AcceptChanges are not in it.
        Return _Model
    End Function

    Public Overrides Sub AcceptChanges()
        ' A fresh clone becomes the model, so later edits to _Data stay out of _Model until the
        ' next accept.
        _Model = CType(_Data.Clone, FieldSchemaModel)
        SetOld()
    End Sub

    Public Overrides Sub RejectChanges()
        ' The working copy is rebuilt from the accepted model, which drops every edit since
        ' construction or the last AcceptChanges.
        _Data = CType(_Model.Clone, FieldSchemaModel)
        SetUnchanged()
    End Sub

    ''' <summary>
    ''' A copy of the current values as a new variable: no ID yet, same application.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' The copy is taken from _Data, so it includes edits that have not been accepted; the new
        ' view model then holds this copy as its _Model and works on a further clone of it.
        Dim copy = CType(_Data.Clone, FieldSchemaModel)
        ' -1 marks the copy as having no ID; the ID property reads it back.
        copy.FieldID = -1
        ' The copy keeps Application and Index, but it is not in Application.Fields, so its edits
        ' add undo units without marking the application modified.
        Return New FieldViewModel(copy) With {.Application = Me.Application, .Index = Me.Index}
    End Function

    ''' <summary>
    ''' Appends _1, _2, ... to the name while another variable of the application being edited has it
    ''' (the one the editor adds it to; a copy's Application is still the one it came from).
    ''' </summary>
    Public Sub EnsureNameIsNotDuplicate()
        ' The name is checked against the application being edited now, not against Application,
        ' which for a pasted copy is still its source.
        Dim target = AdminViewModel.Instance.CurrentApplication
        ' Nothing to check without a current application or a name.
        If target Is Nothing OrElse String.IsNullOrEmpty(_Data.Name) Then Return
        ' The suffix is always appended to the original name, not to the last attempt: if "Weight"
        ' and "Weight_1" exist, the loop tries "Weight_1" and then settles on "Weight_2".
        Dim baseName = _Data.Name
        Dim suffix = 1
        ' The variable itself is excluded by reference, so an item already in the list does not
        ' clash with its own name.
        While target.Fields.Where(Function(f) f IsNot Me).FieldNameExists(_Data.Name)
            ' Writes _Data directly, so the renaming adds no undo unit and raises no
            ' PropertyChanged.
            _Data.Name = baseName & "_" & suffix
            suffix += 1
        End While
    End Sub

    ''' <summary>
    ''' A popup variable must be as long as the longest key of its popup: with throwIfShort the
    ''' shortfall is reported, otherwise the length is raised to fit.
    ''' </summary>
    Public Sub EnsurePopupLengthIsEnough(Optional throwIfShort As Boolean = True)
        If _Data.Popup Is Nothing OrElse _Data.Popup.Records.Count = 0 Then Return
        ' The longest key text decides the length, and a Nothing key counts as length 0; for
        ' example, keys "A", "BCD" and Nothing give 3.
        Dim minLength = _Data.Popup.Records.Max(Function(r) If(r.Key, "").ToString.Length)
        ' An equal length is enough; only a shorter one goes on.
        If Length >= minLength Then Return
        ' The exception carries the variable number and the needed length along with the message.
        If throwIfShort Then Throw New PopupLengthValidationException($"Length must be at least {minLength} to hold the values of popup {PopupFile}.", VariableNumber, minLength)
        ' Goes through the Length property, so the raise adds an undo unit and raises
        ' PropertyChanged like a user edit.
        Length = minLength
    End Sub

    Public Overrides Sub Validate()
        ' Only calculated variables have their calculation text checked.
        If Type = FieldType.Calculated Then
            Try
                ' Any exception thrown by the check is turned into a ValidationException with the
                ' same message and this variable's number.
                CalculationHelper.Validate(Calculation)
            Catch ex As Exception
                Throw New ValidationException(ex.Message, VariableNumber)
            End Try
        End If
        ' Runs for every type, after the calculation check, and throws when the length is too
        ' short.
        EnsurePopupLengthIsEnough(True)
    End Sub

    ''' <summary>
    ''' Rebuilds the references of every variable of the application.
    ''' </summary>
    Public Sub RefreshReferences()
        ' Without an application or a field list there is nothing to link, and the existing lists
        ' stay as they are.
        If Application Is Nothing OrElse Application.Fields Is Nothing Then Return
        ' Each variable in turn is the target: its list is cleared, then every variable is tested
        ' as a source that might point at it.
        For Each target In Application.Fields
            target._References.Clear()
            For Each source In Application.Fields
                Dim propertyName As String = Nothing
                ' The raw stored number is compared with the target's number, so a stored 0
                ' matches only a variable numbered 0.
                If source.Type = FieldType.Lookup AndAlso source._Data.LookupField = target.VariableNumber Then
                    propertyName = NameOf(LookupField)
                ElseIf source.Type = FieldType.Range AndAlso source._Data.RangeField = target.VariableNumber Then
                    propertyName = NameOf(RangeField)
                ElseIf source.Type = FieldType.Calculated AndAlso CalculationHelper.ContainsVariable(source.Calculation, target.VariableNumber, True) Then
                    propertyName = NameOf(Calculation)
                End If
                ' A variable pointing at itself is skipped, and because of the ElseIf chain a
                ' source adds at most one reference to a given target.
                If propertyName IsNot Nothing AndAlso source IsNot target Then
                    ' The value is read by reflection from the property that has the matched name
                    ' and turned into text; for example, LookupField 3 gives "3". TypeName is the
                    ' source's ToString text.
                    target._References.Add(New ReferenceViewModel With {.Type = "Variable", .TypeName = source.ToString, .PropertyName = propertyName,
                                           .PropertyDisplayName = source.GetDisplayName(propertyName), .PropertyValue = CStr(GetType(FieldViewModel).GetProperty(propertyName).GetValue(source))})
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' The first two variables stay, and so does a variable that others point at.
    ''' </summary>
    Public Function CanRemove() As Boolean
        ' Indexes 0 and 1 always stay; the references count is from the last RefreshReferences, so
        ' it can be stale after edits that did not trigger one. For example, Index 2 with an empty
        ' list returns True.
        Return Index > 1 AndAlso References.Count = 0
    End Function

    ''' <summary>
    ''' The text the variable lists show, e.g. "V3 - Weight".
    ''' </summary>
    Public Overrides Function ToString() As String
        ' RefreshReferences also uses this text as the TypeName of each reference.
        Return $"V{VariableNumber} - {Name}"
    End Function

#End Region

End Class
