' Wraps a StoredQueryModel so its ID and Name can be edited and bound without touching the model
' until AcceptChanges copies the fields back. RejectChanges instead reloads the fields from the
' model without going through the property setters.
Imports Lorvilor.QualityWindow.Models
Public Class StoredQueryViewModel
    Inherits BaseViewModel
    ''' <summary>
    ''' Wraps a fresh, empty model.
    ''' </summary>
    Public Sub New()
        Me.New(New StoredQueryModel)
    End Sub

    Public Sub New(ByVal model As StoredQueryModel)
        _Model = model
        InitializeViewModel()
        SetOld()
    End Sub


#Region "Overrides"

    Private Sub InitializeViewModel()
        _ID = _Model.ID
        _Name = _Model.Name
    End Sub

    Private _Model As StoredQueryModel

#End Region

#Region "ViewModel"

    Private _ID As Integer
    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(ByVal value As Integer)
            If _ID <> value Then
                _ID = value
                OnPropertyChanged("ID")
            End If
        End Set
    End Property

    Private _Name As String
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            ' In VB, the string <> operator treats Nothing and an empty string as equal, so
            ' changing Name between the two raises no PropertyChanged.
            If _Name <> value Then
                _Name = value
                OnPropertyChanged("Name")
            End If
        End Set
    End Property

#End Region

#Region "Methods"

    Public Overrides Sub AcceptChanges()
        _Model.ID = Me._ID
        _Model.Name = Me._Name

        SetUnchanged()
    End Sub


    Public Overrides Sub RejectChanges()
        _ID = _Model.ID
        _Name = _Model.Name

        SetUnchanged()
    End Sub

#End Region

End Class
