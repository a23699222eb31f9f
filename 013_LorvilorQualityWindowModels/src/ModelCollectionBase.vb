''' <summary>
''' Collection of BaseModel items in which SetItem, InsertItem and RemoveItem all throw
''' NotSupportedException, so Add, Insert, Remove and the indexer setter fail. Emptying goes through
''' ClearItems, which Shadows the base method and simply calls it. CollectionChanged is a custom
''' event whose handlers are combined into _CollectionChanged and invoked only when that list is not
''' Nothing. RelayCollectionChanged forwards a source's change events as this collection's own.
''' While _isSuppressed is set, it drops every action except Reset, which clears suppression and is
''' passed on.
''' </summary>
Public Class ModelCollectionBase(Of TSchema As BaseModel)
    Inherits ObjectModel.Collection(Of TSchema)

    Private _isReadOnly As Boolean = False
    Private _CollectionChanged As Specialized.NotifyCollectionChangedEventHandler

    Private _isSuppressed As Boolean = False

    Sub New(Optional ByVal isReadOnly As Boolean = False)
        _isReadOnly = isReadOnly
    End Sub

    Friend Shadows Sub ClearItems()
        MyBase.ClearItems()
    End Sub

    Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As TSchema)
        Throw New NotSupportedException()
    End Sub

    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As TSchema)
        Throw New NotSupportedException()
    End Sub

    Protected Overrides Sub RemoveItem(ByVal index As Integer)
        Throw New NotSupportedException()
    End Sub

    Private Sub RelayCollectionChanged(ByVal sender As Object, ByVal e As Specialized.NotifyCollectionChangedEventArgs)
        If e.Action = Specialized.NotifyCollectionChangedAction.Reset Then
            _isSuppressed = False
        ElseIf _isSuppressed Then
            Return
        End If

        RaiseEvent CollectionChanged(Me, e)
    End Sub

    Friend Custom Event CollectionChanged As Specialized.NotifyCollectionChangedEventHandler
        AddHandler(ByVal value As Specialized.NotifyCollectionChangedEventHandler)
            _CollectionChanged = [Delegate].Combine(_CollectionChanged, value)
        End AddHandler

        RemoveHandler(ByVal value As Specialized.NotifyCollectionChangedEventHandler)
            _CollectionChanged = [Delegate].Remove(_CollectionChanged, value)
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
            If _CollectionChanged IsNot Nothing Then
                _CollectionChanged(sender, e)
            End If
        End RaiseEvent
    End Event

End Class
