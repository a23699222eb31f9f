' Wraps a UnitModel for editing a unit's Description and Value, which stay in fields until
' AcceptChanges writes them to the model and RejectChanges reloads them. An item also carries its
' position in a list and a back-reference to its UnitsViewModel. Both start unset (Index -1,
' Parent Nothing) and are assigned from outside through SetIndex, Index and the Friend SetParent.
' Validate checks the two texts unless the value looks bracketed.
Imports System.ComponentModel.DataAnnotations
Imports PELTENOR.Data
Imports Lorvilor.QualityWindow.Models

Public Class UnitItemViewModel
    Inherits BaseViewModel
    Implements ICloneable
    Implements IListItemIndex
    Public Sub New()
        Me.New(New UnitModel)
    End Sub

    Public Sub New(ByVal model As UnitModel)
        _Model = model
        InitializeViewModel()
        SetOld()
    End Sub

#Region "Overrides"

    Private Sub InitializeViewModel()
        _Description = _Model.Description
        _Value = _Model.Value
        _Index = -1
        _Parent = Nothing
    End Sub

    Private _Model As UnitModel

    Public Function GetModel() As UnitModel
        Return _Model
    End Function

#End Region

#Region "ViewModel"

    Private _Description As String
    Public Property Description As String
        Get
            ' Turns null into an empty string on read, so callers such as Validate never see
            ' Nothing here.
            If String.IsNullOrEmpty(_Description) Then
                _Description = String.Empty
            End If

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

    Private _Value As String
    Public Property Value As String
        Get
            If String.IsNullOrEmpty(_Value) Then
                _Value = String.Empty
            End If

            Return _Value
        End Get
        Set(ByVal value As String)
            If _Value <> value Then
                OnPropertyChanging("Value")
                _Value = value
                OnPropertyChanged("Value")
            End If
        End Set
    End Property


    Private _Parent As UnitsViewModel
    Public ReadOnly Property Parent As UnitsViewModel
        Get
            Return _Parent
        End Get

    End Property

    Friend Sub SetParent(ByVal parent As UnitsViewModel)
        _Parent = parent
    End Sub

#End Region

#Region "Methods"

    Public Overrides Sub AcceptChanges()
        _Model.Description = _Description
        _Model.Value = _Value
        SetUnchanged()
    End Sub

    Public Overrides Sub RejectChanges()
        ' This restores Description and Value from the model and keeps Index and Parent.
        _Description = _Model.Description
        _Value = _Model.Value
        SetUnchanged()
    End Sub

#End Region

    ''' <summary>
    ''' The clone gets a fresh empty model and only Value and Description, assigned through the
    ''' setters. Index, Parent and the original model are not shared with the clone.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return New UnitItemViewModel With {.Value = Me.Value, .Description = Me.Description}
    End Function


    Private _Index As Integer
    Public Property Index As Integer Implements IListItemIndex.Index
        Get
            Return _Index
        End Get
        Set(ByVal value As Integer)
            If _Index <> value Then
                OnPropertyChanging("Index")
                _Index = value
                OnPropertyChanged("Index")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the index without the Changing and Changed notifications that the Index setter raises.
    ''' </summary>
    Public Sub SetIndex(ByVal newIndex As Integer) Implements IListItemIndex.SetIndex
        _Index = newIndex
    End Sub

    ''' <summary>
    ''' The checks apply only when Value neither starts with "[" nor ends with "]". "[Temp" or "mm]"
    ''' skip them, while "kg" with an empty Description throws the description error, and an empty
    ''' Value throws the value error first.
    ''' </summary>
    Public Overrides Sub Validate()
        If (Not (Me.Value.StartsWith("[") Or Me.Value.EndsWith("]"))) Then
            If String.IsNullOrEmpty(Me.Value) Then Throw New ValidationException("Value for unit must not be null.")
            If String.IsNullOrEmpty(Me.Description) Then Throw New ValidationException("Value for description must not be null.")
        End If

    End Sub
End Class
