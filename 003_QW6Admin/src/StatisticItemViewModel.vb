Imports System.ComponentModel
Imports Lorvilor.QualityWindow.Models

''' <summary>
''' Editor Item or cell. View of Statistic Model
''' </summary>
Public Class StatisticItemViewModel
    Inherits BaseViewModel


#Region " Implementation INotifyPropertyChanged "

#Region "Implementation of the ViewModel Collection of Rules and ordinal index"


#End Region
#End Region

#Region " Implementation of ICloneable "


#End Region

#Region "Constructors"

    Private _Model As StatisticModel

    ''' <summary>
    ''' The chained constructor calls SetOld, and SetNew then overrides that state for a fresh
    ''' model.
    ''' </summary>
    Public Sub New()
        Me.New(New Lorvilor.QualityWindow.Models.StatisticModel())
        Me.SetNew()
    End Sub

    ''' <summary>
    ''' The model is kept by reference; edits stay in the fields until AcceptChanges copies them
    ''' back.
    ''' </summary>
    Public Sub New(ByVal model As StatisticModel)

        Me._Model = model
        Me.InitializeViewModel()
        'copy the data from the model object to the editing layer
        Me.SetOld()

    End Sub


#End Region

#Region "viewmodel properties"
    Private _Abbreviation As String
    Private _Description As String
    Private _Enabled As Boolean
    Private _ID As Integer
    Private _ValueType As String
    Private _Visible As Boolean
#End Region

#Region " viewmodel methods"

    Private Sub InitializeViewModel()
        'set the viewmodel properties from the model
        Me._Abbreviation = Me._Model.Abbreviation
        Me._Description = Me._Model.Description
        Me._Enabled = Me._Model.Enabled
        ' _ID has no setter. It holds the StatisticID read at the last initialisation, and
        ' AcceptChanges refreshes it from the model.
        Me._ID = Me._Model.StatisticID
        Me._ValueType = Me._Model.ValueType
        Me._Visible = Me._Model.Visible

    End Sub

    ''' <summary>
    ''' Returns the bound instance, not a copy; it holds unaccepted edits only after AcceptChanges.
    ''' </summary>
    Public Function GetModel() As StatisticModel
        Return Me._Model
    End Function


#End Region

#Region " viewmodel properties"
    ''' <summary>
    ''' Gets the ID of the ViewModel
    ''' </summary>
    ''' <remarks>This is a key field that is unique to each 
    ''' statistic. This also serves as an identifier of the viewmodel item
    ''' index to the collection and when we are listening to the changed 
    ''' of the underlying collection.</remarks>
    Public ReadOnly Property ID() As Integer
        Get
            ' This reads the model directly, so it can differ from _ID if the model changes after
            ' initialisation.
            Return Me._Model.StatisticID
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets the abbreviation or name of statistic
    ''' </summary>
    Public Property Abbreviation() As String
        Get
            Return Me._Abbreviation
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them raises no change.
            If Me._Abbreviation <> value Then
                Me._Abbreviation = value
                Me.OnPropertyChanged("Abbreviation")
            End If
        End Set
    End Property

    Public Property [Description]() As String
        Get

            Return Me._Description
        End Get
        Set(ByVal value As String)
            If Me._Description <> value Then
                Me._Description = value
                Me.OnPropertyChanged("Description")
            End If
        End Set

    End Property

    Public Property Enabled() As Boolean
        Get

            Return Me._Enabled

        End Get
        Set(ByVal value As Boolean)
            If Me._Enabled <> value Then
                Me._Enabled = value
                Me.OnPropertyChanged("Enabled")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Gets or Sets the ValueType 
    ''' </summary>
    ''' <remarks>This is the string form of the script data type such as Vbscript Data type</remarks>
    Public Property ValueType() As String
        Get
            Return Me._ValueType
        End Get
        Set(ByVal value As String)
            If Me._ValueType <> value Then
                Me._ValueType = value
                Me.OnPropertyChanged("ValueType")
            End If
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return Me._Visible

        End Get
        Set(ByVal value As Boolean)
            If Me._Visible <> value Then
                Me._Visible = value
                Me.OnPropertyChanged("Visible")
            End If
        End Set
    End Property
#End Region

#Region " Implementation of IEditableObject "

    ''' <summary>
    ''' The field values are copied back to the model, and the item is then marked unchanged.
    ''' </summary>
    Public Overrides Sub AcceptChanges()

        Me._Model.Abbreviation = Me._Abbreviation
        Me._Model.Description = Me._Description
        Me._Model.Enabled = Me._Enabled
        Me._ID = Me._Model.StatisticID
        Me._Model.ValueType = Me._ValueType
        Me._Model.Visible = Me._Visible

        Me.SetUnchanged()

    End Sub
    ''' <remarks>This retrieve all data from the bound  Model
    ''' and sets all properties of the clientEditor back to the last bound data</remarks>

    Public Overrides Sub RejectChanges()

        Me.InitializeViewModel()
        Me.SetUnchanged()

    End Sub

    ''' <summary>
    ''' Equality depends on ID alone, so items with the same ID match even when their other fields
    ''' differ. Contains, IndexOf and Remove on lists of these items use this rule.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        ElseIf TypeOf (obj) IsNot StatisticItemViewModel Then
            Return False
        Else
            Return CType(obj, StatisticItemViewModel).ID = Me.ID
        End If
    End Function

#End Region


End Class
