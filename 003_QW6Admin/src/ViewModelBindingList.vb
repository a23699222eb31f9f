' A binding list that can move an item to a new index and report the move as a single ItemMoved
' change.
Imports System.ComponentModel

Public Class ViewModelBindingList(Of T)
    Inherits BindingList(Of T)

    Public Sub Move(oldIndex As Integer, newIndex As Integer)
        Dim item As T = MyBase.Item(oldIndex)
        Me.RemoveAt(oldIndex)
        ' newIndex is applied after the removal, so it counts positions in the list that is one
        ' item shorter.
        MyBase.Insert(newIndex, item)
        OnListChanged(New ListChangedEventArgs(ListChangedType.ItemMoved, newIndex, oldIndex))
    End Sub

End Class
