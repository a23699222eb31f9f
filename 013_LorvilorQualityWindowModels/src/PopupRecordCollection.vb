''' <summary>
''' Wraps a LinkedList of popup records so callers can add or remove records only at either end,
''' clear the list, count it and enumerate it front to back. First and Last return Nothing on an
''' empty list, but RemoveFirst and RemoveLast on an empty list throw the LinkedList's
''' InvalidOperationException. Each add wraps the model in a new node, so one model can appear more
''' than once. The enumerator is non-generic, so items come out typed as Object.
''' </summary>
Public Class PopupRecordCollection
    Implements IEnumerable
    Private _list As New LinkedList(Of PopupRecordModel)

    Public Sub AddFirst(model As PopupRecordModel)
        _list.AddFirst(New LinkedListNode(Of PopupRecordModel)(model))
    End Sub
    Public Sub RemoveFirst()
        _list.RemoveFirst()
    End Sub

    Public Sub AddLast(model As PopupRecordModel)
        _list.AddLast(New LinkedListNode(Of PopupRecordModel)(model))
    End Sub
    Public Sub RemoveLast()
        _list.RemoveLast()
    End Sub

    Public Sub Clear()
        _list.Clear()
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return _list.Count
        End Get
    End Property

    Public ReadOnly Property First As PopupRecordModel
        Get
            If _list.First IsNot Nothing Then
                Return _list.First.Value
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Last As PopupRecordModel
        Get
            If _list.Last IsNot Nothing Then
                Return _list.Last.Value
            End If
            Return Nothing
        End Get
    End Property


    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _list.GetEnumerator
    End Function

End Class
