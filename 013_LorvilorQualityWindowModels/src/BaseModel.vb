' Base for models that raise PropertyChanged and keep an IsChanged flag that stays set until
' ApplyChanges clears it.
Imports System.ComponentModel

Public MustInherit Class BaseModel
    Implements INotifyPropertyChanged
    Implements ICloneable

    Private _IsChanged As Boolean
    Public ReadOnly Property IsChanged As Boolean
        Get
            Return _IsChanged
        End Get
    End Property

    Public Overridable Sub ApplyChanges()
        _IsChanged = False
    End Sub

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' The flag is set before the event fires, so handlers already see IsChanged as True.
        _IsChanged = True
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' MemberwiseClone is shallow: the copy shares reference-typed fields and event subscribers and
    ''' keeps the current IsChanged value.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return MemberwiseClone()
    End Function
End Class
