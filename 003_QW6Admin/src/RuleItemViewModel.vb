' Wraps a RuleModel so a rule and its alarm and acknowledgement e-mail settings can be edited,
' checked and then either committed or discarded. The constructor copies the model into private
' fields through InitializeViewModel, and the public properties edit only those fields while
' raising change events. AcceptChanges writes every editable field back into the model, and
' RejectChanges reloads the fields from the model. Blank sender addresses, subjects and templates
' are filled with defaults at load time, so committing stores those defaults in the model.
' Validate throws on the first missing value, and Clone copies the editable settings into a new,
' unsaved item.
Imports System.Linq
Imports Lorvilor.QualityWindow.Models

Public Class RuleItemViewModel
    Inherits BaseViewModel
    Implements System.ICloneable
    Implements IListItemIndex

#Region "Fields"
    ''' <summary>
    ''' The model is read only by InitializeViewModel and written only by AcceptChanges, so edits
    ''' reach it only when AcceptChanges is called.
    ''' </summary>
    Private _Model As RuleModel

    Private _Name As String
    Private _Condition As String
    Private _Description As String
    ''' <summary>
    ''' No property exposes the ID; it is loaded from the model and written back unchanged by
    ''' AcceptChanges.
    ''' </summary>
    Private _ID As Integer
    Private _Max As Integer
    Private _Min As Integer
    Private _Zone As String
    ''' <summary>
    ''' Starts at -1 after every load, including each RejectChanges, until SetIndex or the Index
    ''' setter assigns a position.
    ''' </summary>
    Private _Index As Integer
    ''' <summary>
    ''' Stays Nothing until SetParent is called; AcceptChanges and RejectChanges do not touch it.
    ''' </summary>
    Private _Parent As RulesViewModel

    Private _Deleted As Boolean


    Private _RequireAck As Boolean
    Private _NotificationEnabled As Boolean
    Private _NotificationFromAddress As String
    Private _NotificationToAddress As String
    Private _NotificationSubject As String
    Private _NotificationTextTemplate As String
    Private _NotificationHTMLTemplate As String


    Private _AcknowledgementEnabled As Boolean
    Private _AcknowledgementFromAddress As String
    Private _AcknowledgementToAddress As String
    Private _AcknowledgementSubject As String
    ''' <summary>
    ''' Backs the AcknowledgementTextTemplate property despite its different name.
    ''' </summary>
    Private _AckNotificationTextTemplate As String
    Private _AcknowledgementHTMLTemplate As String
#End Region

    ''' <summary>
    ''' Creates a new instance of a RuleItemViewModel with no parent and an empty model
    ''' </summary>
    Public Sub New()
        ' The chained constructor runs SetOld on the new empty model, so SetNew must come after it
        ' to leave this item in its new state.
        MyClass.New(New RuleModel)
        SetNew()
    End Sub

    ''' <summary>
    ''' Creates a new instance of a RuleItemViewModel with the given RuleModel
    ''' </summary>
    Public Sub New(ByVal model As RuleModel)
        ' The model is kept and read immediately, so it and its RuleNotificationOptions must not
        ' be Nothing.
        _Model = model
        InitializeViewModel()
        SetOld()
    End Sub

    ''' <summary>
    ''' Called by the constructor and again by RejectChanges, so a reload drops every unsaved edit
    ''' and also resets Index to -1 and Deleted to False.
    ''' </summary>
    Private Sub InitializeViewModel()
        ' Supplies the fallback sender used for both the alarm and acknowledgement From addresses
        ' below.
        Dim qwEmailSrvOpt = PELTENOR.Core.Configuration.Options.EmailServerOptions.Create()
        _Name = _Model.Name
        _Condition = _Model.Condition
        _Description = _Model.Description
        _ID = _Model.RuleID
        _Max = _Model.Max
        _Min = _Model.Min
        _Zone = _Model.Zone
        _Index = -1
        _Deleted = False

        _NotificationEnabled = _Model.RuleNotificationOptions.Enabled
        ' IIf evaluates both branches before choosing, so the default and the model value are both
        ' read on every load. An empty or whitespace-only address such as "  " is replaced by the
        ' configured default sender.
        _NotificationFromAddress = IIf(String.IsNullOrWhiteSpace(_Model.RuleNotificationOptions.FromAddress),
                                       qwEmailSrvOpt.DefaultFromAddress, _Model.RuleNotificationOptions.FromAddress)
        ' To addresses get no default, so an empty one stays empty and Validate later rejects it
        ' when its notification is enabled.
        _NotificationToAddress = _Model.RuleNotificationOptions.ToAddress

        ' Subjects and templates that are empty or whitespace fall back to resource text. For
        ' example, a stored subject of " " loads as the default subject, and a later AcceptChanges
        ' saves that default text into the model.
        _NotificationSubject = IIf(String.IsNullOrWhiteSpace(_Model.RuleNotificationOptions.Subject),
                                       My.Resources.Resources.NotificationRuleViolationDefaultSubject, _Model.RuleNotificationOptions.Subject)
        _NotificationTextTemplate = IIf(String.IsNullOrWhiteSpace(_Model.RuleNotificationOptions.TextTemplate),
                                       My.Resources.Resources.NotificationRuleViolationDefaultTextTemplate, _Model.RuleNotificationOptions.TextTemplate)
        _NotificationHTMLTemplate = IIf(String.IsNullOrWhiteSpace(_Model.RuleNotificationOptions.HTMLTemplate),
                                       My.Resources.Resources.NotificationRuleViolationDefaultHTMLTemplate, _Model.RuleNotificationOptions.HTMLTemplate)

        _AcknowledgementEnabled = _Model.RuleNotificationOptions.AcknowledgementEnabled
        ' Uses the same default sender as the alarm notification when the acknowledgement sender
        ' is blank.
        _AcknowledgementFromAddress = IIf(String.IsNullOrWhiteSpace(_Model.RuleNotificationOptions.AcknowledgementFromAddress),
                                       qwEmailSrvOpt.DefaultFromAddress, _Model.RuleNotificationOptions.AcknowledgementFromAddress)
        _AcknowledgementToAddress = _Model.RuleNotificationOptions.AcknowledgementToAddress

        ' Acknowledgement subject and templates draw on their own resource defaults, separate from
        ' the alarm ones.
        _AcknowledgementSubject = IIf(String.IsNullOrWhiteSpace(_Model.RuleNotificationOptions.AcknowledgementSubject),
                                       My.Resources.Resources.NotificationAlarmAcknowledgementDefaultSubject, _Model.RuleNotificationOptions.AcknowledgementSubject)
        _AckNotificationTextTemplate = IIf(String.IsNullOrWhiteSpace(_Model.RuleNotificationOptions.AcknowledgementTextTemplate),
                       My.Resources.Resources.NotificationAlarmAcknowledgementDefaultTextTemplate, _Model.RuleNotificationOptions.AcknowledgementTextTemplate)
        _AcknowledgementHTMLTemplate = IIf(String.IsNullOrWhiteSpace(_Model.RuleNotificationOptions.AcknowledgementHTMLTemplate),
                       My.Resources.Resources.NotificationAlarmAcknowledgementDefaultHTMLTemplate, _Model.RuleNotificationOptions.AcknowledgementHTMLTemplate)
        _RequireAck = _Model.RuleNotificationOptions.RequireAcknowledgement
    End Sub

    ''' <summary>
    ''' Gets the underlying model for this ViewModel
    ''' </summary>
    Public Function GetModel() As RuleModel
        Return _Model
    End Function

    ''' <summary>
    ''' Sets the index of this RuleItem in the LIST object
    ''' </summary>
    ''' <remarks>This does nothing to update the parent collection, it is the sole responsibility of the parent window to update its collections</remarks>
    Public Sub SetIndex(ByVal newIndex As Integer) Implements IListItemIndex.SetIndex
        ' Assigns the field directly, so unlike the Index setter it raises no PropertyChanging or
        ' PropertyChanged events.
        _Index = newIndex
    End Sub

    ''' <summary>
    ''' Sets the Parent app object that contains this RuleItem
    ''' </summary>
    ''' <remarks>This does nothing to update the parent collection, it is the sole responsibility of the parent window to update its collections</remarks>
    Friend Sub SetParent(ByVal newParent As RulesViewModel)
        _Parent = newParent
    End Sub

    ''' <summary>
    ''' The Parent RulesViewModel object that contains this RuleItem or nothing if this is a new Rule
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Parent() As RulesViewModel
        Get
            Return _Parent
        End Get
    End Property


    ''' <summary>
    ''' The index of this RuleItem in the parent list object
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property Index() As Integer Implements IListItemIndex.Index
        Get
            Return _Index
        End Get
        Set(ByVal value As Integer)
            ' Events fire only when the value really changes, so setting the current value again
            ' notifies nobody.
            If _Index <> value Then
                OnPropertyChanging("Index")
                _Index = value
                OnPropertyChanged("Index")
            End If
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            ' Visual Basic string comparison treats Nothing and "" as equal, so changing Nothing
            ' to "" or back raises no events. The string properties below follow the same pattern.
            If _Name <> value Then
                OnPropertyChanging("Name")
                _Name = value
                OnPropertyChanged("Name")
            End If
        End Set
    End Property

    Public Property Condition() As String
        Get
            Return _Condition
        End Get
        Set(ByVal value As String)
            If _Condition <> value Then
                OnPropertyChanging("Condition")
                _Condition = value
                OnPropertyChanged("Condition")
            End If
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            If _Description <> value Then
                OnPropertyChanging("Description")
                _Description = value
                OnPropertyChanged("Description")
            End If
        End Set
    End Property

    Public Property Max() As Integer
        Get
            Return _Max
        End Get
        Set(ByVal value As Integer)
            ' Each setter changes only the field; the model still holds the old value until
            ' AcceptChanges runs.
            If _Max <> value Then
                OnPropertyChanging("Max")
                _Max = value
                OnPropertyChanged("Max")
            End If
        End Set

    End Property
    Public Property Min() As Integer
        Get
            Return _Min
        End Get
        Set(ByVal value As Integer)
            If _Min <> value Then
                OnPropertyChanging("Min")
                _Min = value
                OnPropertyChanged("Min")
            End If
        End Set

    End Property
    Public Property Zone() As String
        Get
            Return _Zone
        End Get
        Set(ByVal value As String)
            If _Zone <> value Then
                OnPropertyChanging("Zone")
                _Zone = value
                OnPropertyChanged("Zone")
            End If
        End Set
    End Property

#Region "Notification properties"
    Public Property NotificationEnabled() As Boolean
        Get
            Return _NotificationEnabled
        End Get
        Set(ByVal value As Boolean)
            ' Turning this on makes Validate require a To address, a subject and a text template
            ' for the alarm notification.
            If _NotificationEnabled <> value Then
                OnPropertyChanging("NotificationEnabled")
                _NotificationEnabled = value
                OnPropertyChanged("NotificationEnabled")
            End If
        End Set
    End Property

    Public Property NotificationFromAddress() As String
        Get
            Return _NotificationFromAddress
        End Get
        Set(ByVal value As String)
            If _NotificationFromAddress <> value Then
                OnPropertyChanging("NotificationFromAddress")
                _NotificationFromAddress = value
                OnPropertyChanged("NotificationFromAddress")
            End If
        End Set
    End Property

    Public Property NotificationToAddress() As String
        Get
            Return _NotificationToAddress
        End Get
        Set(ByVal value As String)
            If _NotificationToAddress <> value Then
                OnPropertyChanging("NotificationToAddress")
                _NotificationToAddress = value
                OnPropertyChanged("NotificationToAddress")
            End If
        End Set
    End Property

    Public Property NotificationSubject() As String
        Get
            Return _NotificationSubject
        End Get
        Set(ByVal value As String)
            If _NotificationSubject <> value Then
                OnPropertyChanging("NotificationSubject")
                _NotificationSubject = value
                OnPropertyChanged("NotificationSubject")
            End If
        End Set
    End Property

    Public Property NotificationTextTemplate() As String
        Get
            Return _NotificationTextTemplate
        End Get
        Set(ByVal value As String)
            If _NotificationTextTemplate <> value Then
                OnPropertyChanging("NotificationTextTemplate")
                _NotificationTextTemplate = value
                OnPropertyChanged("NotificationTextTemplate")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Validate never checks this template, so it may be left empty even when notification is
    ''' enabled.
    ''' </summary>
    Public Property NotificationHTMLTemplate() As String
        Get
            Return _NotificationHTMLTemplate
        End Get
        Set(ByVal value As String)
            If _NotificationHTMLTemplate <> value Then
                OnPropertyChanging("NotificationHTMLTemplate")
                _NotificationHTMLTemplate = value
                OnPropertyChanged("NotificationHTMLTemplate")
            End If
        End Set
    End Property

#End Region

#Region "Acknowledgement properties"
    Public Property AcknowledgementEnabled() As Boolean
        Get
            Return _AcknowledgementEnabled
        End Get
        Set(ByVal value As Boolean)
            ' Turning this on makes Validate require a To address, a subject and a text template
            ' for the acknowledgement notification.
            If _AcknowledgementEnabled <> value Then
                OnPropertyChanging("AcknowledgementEnabled")
                _AcknowledgementEnabled = value
                OnPropertyChanged("AcknowledgementEnabled")
            End If
        End Set
    End Property

    Public Property AcknowledgementFromAddress() As String
        Get
            Return _AcknowledgementFromAddress
        End Get
        Set(ByVal value As String)
            If _AcknowledgementFromAddress <> value Then
                OnPropertyChanging("AcknowledgementFromAddress")
                _AcknowledgementFromAddress = value
                OnPropertyChanged("AcknowledgementFromAddress")
            End If
        End Set
    End Property

    Public Property AcknowledgementToAddress() As String
        Get
            Return _AcknowledgementToAddress
        End Get
        Set(ByVal value As String)
            If _AcknowledgementToAddress <> value Then
                OnPropertyChanging("AcknowledgementToAddress")
                _AcknowledgementToAddress = value
                OnPropertyChanged("AcknowledgementToAddress")
            End If
        End Set
    End Property

    Public Property AcknowledgementSubject() As String
        Get
            Return _AcknowledgementSubject
        End Get
        Set(ByVal value As String)
            If _AcknowledgementSubject <> value Then
                OnPropertyChanging("AcknowledgementSubject")
                _AcknowledgementSubject = value
                OnPropertyChanged("AcknowledgementSubject")
            End If
        End Set
    End Property

    Public Property AcknowledgementTextTemplate() As String
        Get
            Return _AckNotificationTextTemplate
        End Get
        Set(ByVal value As String)
            ' The field name differs from the property name, but the events use the property name
            ' so bindings stay in step.
            If _AckNotificationTextTemplate <> value Then
                OnPropertyChanging("AcknowledgementTextTemplate")
                _AckNotificationTextTemplate = value
                OnPropertyChanged("AcknowledgementTextTemplate")
            End If
        End Set
    End Property
    Public Property AcknowledgementHTMLTemplate() As String
        Get
            Return _AcknowledgementHTMLTemplate
        End Get
        Set(ByVal value As String)
            If _AcknowledgementHTMLTemplate <> value Then
                OnPropertyChanging("AcknowledgementHTMLTemplate")
                _AcknowledgementHTMLTemplate = value
                OnPropertyChanged("AcknowledgementHTMLTemplate")
            End If
        End Set
    End Property

#End Region

    Public Property RequireAcknowledgement() As Boolean
        Get
            Return _RequireAck
        End Get
        Set(ByVal value As Boolean)
            If _RequireAck <> value Then
                OnPropertyChanging("RequireAcknowledgement")
                _RequireAck = value
                OnPropertyChanged("RequireAcknowledgement")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copies every editable field into the model, including any defaults filled in at load. Index,
    ''' Parent and Deleted stay outside the model.
    ''' </summary>
    Public Overrides Sub AcceptChanges()
        _Model.Name = _Name
        _Model.Condition = _Condition
        _Model.Description = _Description
        ' The ID can only change through the model, so this writes back the value loaded in
        ' InitializeViewModel.
        _Model.RuleID = _ID
        _Model.Max = _Max
        _Model.Min = _Min
        _Model.Zone = _Zone

        ' The options record carries the rule's name as its identifier, so renaming a rule renames
        ' that identifier on commit.
        _Model.RuleNotificationOptions.RuleIdentifier = _Name

        _Model.RuleNotificationOptions.Enabled = _NotificationEnabled
        _Model.RuleNotificationOptions.FromAddress = _NotificationFromAddress
        _Model.RuleNotificationOptions.ToAddress = _NotificationToAddress
        _Model.RuleNotificationOptions.Subject = _NotificationSubject
        _Model.RuleNotificationOptions.TextTemplate = _NotificationTextTemplate
        _Model.RuleNotificationOptions.HTMLTemplate = _NotificationHTMLTemplate

        _Model.RuleNotificationOptions.AcknowledgementEnabled = _AcknowledgementEnabled
        _Model.RuleNotificationOptions.AcknowledgementFromAddress = _AcknowledgementFromAddress
        _Model.RuleNotificationOptions.AcknowledgementToAddress = _AcknowledgementToAddress
        _Model.RuleNotificationOptions.AcknowledgementSubject = _AcknowledgementSubject
        _Model.RuleNotificationOptions.AcknowledgementTextTemplate = _AckNotificationTextTemplate
        _Model.RuleNotificationOptions.AcknowledgementHTMLTemplate = _AcknowledgementHTMLTemplate

        _Model.RuleNotificationOptions.RequireAcknowledgement = _RequireAck
        ' Runs only after every field has been copied, marking the item as matching its model.
        SetOld()
    End Sub

    Public Overrides Sub RejectChanges()
        ' Reloads from the model rather than from a saved copy of the fields, so any change made
        ' to the model since the last load also appears here.
        InitializeViewModel()
        SetUnchanged()
    End Sub

    ''' <summary>
    ''' The parameterless constructor gives the copy a fresh RuleModel and a new state. Its own
    ''' model stays empty until the copy's AcceptChanges runs.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim r As New RuleItemViewModel
        With Me
            ' Values pass through the copy's property setters, so its change events fire for each
            ' one that differs from its freshly loaded value.
            r.Condition = .Condition
            r.Description = .Description
            r.Max = .Max
            r.Min = .Min
            r.Name = .Name
            ' ID, Index and Parent are not copied, so the copy keeps the new model's ID, an Index
            ' of -1 and no parent until its owner assigns them.
            r.Zone = .Zone

            ' Fields are copied as they stand, so defaults filled in when this item loaded carry
            ' over to the copy as ordinary values.
            r.NotificationEnabled = .NotificationEnabled
            r.NotificationFromAddress = .NotificationFromAddress
            r.NotificationToAddress = .NotificationToAddress
            r.NotificationSubject = .NotificationSubject
            r.NotificationTextTemplate = .NotificationTextTemplate
            r.NotificationHTMLTemplate = .NotificationHTMLTemplate

            r.AcknowledgementEnabled = .AcknowledgementEnabled
            r.AcknowledgementFromAddress = .AcknowledgementFromAddress
            r.AcknowledgementToAddress = .AcknowledgementToAddress
            r.AcknowledgementSubject = .AcknowledgementSubject
            r.AcknowledgementTextTemplate = .AcknowledgementTextTemplate
            r.AcknowledgementHTMLTemplate = .AcknowledgementHTMLTemplate
            r.RequireAcknowledgement = .RequireAcknowledgement

        End With
        Return r
    End Function

    ''' <summary>
    ''' Checks run in a fixed order and stop at the first failure, so only one message is reported
    ''' per call. Every message after the first is prefixed with the rule name.
    ''' </summary>
    Public Overrides Sub Validate()
        ' IsNullOrEmpty lets a whitespace-only value through, unlike the whitespace test used when
        ' loading.
        If String.IsNullOrEmpty(Name) Then
            Throw New ValidationException("Rule identifier is required.")
        End If

        If String.IsNullOrEmpty(Zone) Then
            Throw New ValidationException(Name & " - Zone is required.")
        End If

        If String.IsNullOrEmpty(Description) Then
            Throw New ValidationException(Name & " - Description is required.")
        End If
        If String.IsNullOrEmpty(Condition) Then
            Throw New ValidationException(Name & " - Condition is required.")
        End If
        If String.IsNullOrEmpty(Max) Then
            Throw New ValidationException(Name & " - Max value is required.")
        End If
        Dim v As Integer
        If Not Integer.TryParse(Max, v) Then
            Throw New ValidationException(Name & " - Max value must be numeric.")
        End If
        If String.IsNullOrEmpty(Min) Then
            Throw New ValidationException(Name & " - Min value is required.")
        End If
        If Not Integer.TryParse(Min, v) Then
            Throw New ValidationException(Name & " - Min value must be numeric.")
        End If

        ' Notification checks apply only when the matching switch is on. With notifications off, a
        ' blank To address passes.
        If NotificationEnabled AndAlso String.IsNullOrEmpty(NotificationToAddress) Then
            Throw New ValidationException(Name & " - Alarm notification, To Address is required.")
        End If
        If NotificationEnabled AndAlso String.IsNullOrEmpty(NotificationSubject) Then
            Throw New ValidationException(Name & " - Alarm notification, Subject is required.")
        End If
        If NotificationEnabled AndAlso String.IsNullOrEmpty(NotificationTextTemplate) Then
            Throw New ValidationException(Name & " - Alarm notification, Text template is required.")
        End If
        ' Acknowledgement fields are checked on their own switch, separate from
        ' NotificationEnabled and RequireAcknowledgement.
        If AcknowledgementEnabled AndAlso String.IsNullOrEmpty(AcknowledgementToAddress) Then
            Throw New ValidationException(Name & " - Acknowledgement notification, To Address is required.")
        End If
        If AcknowledgementEnabled AndAlso String.IsNullOrEmpty(AcknowledgementSubject) Then
            Throw New ValidationException(Name & " - Acknowledgement notification, Subject is required.")
        End If
        If AcknowledgementEnabled AndAlso String.IsNullOrEmpty(AcknowledgementTextTemplate) Then
            Throw New ValidationException(Name & " - Acknowledgement notification, Text template is required.")
        End If
    End Sub

    Public Overrides Function ToString() As String
        ' A rule with no name yields just "Rule: ", because concatenating Nothing adds no text.
        Return "Rule: " & Name
    End Function
End Class
