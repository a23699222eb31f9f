Imports Lorvilor.QualityWindow.Models

''' <summary>
''' The units of measure file as an ordered list of unit items, like RulesViewModel. Item edits are
''' recorded in the undo engine; each item knows its position.
''' </summary>
Public Class UnitsViewModel
    Inherits BaseViewModel
    Implements IEnumerable

    ''' <summary>
    ''' The list is created on first use through InnerList, which hooks its ListChanged handler
    ''' exactly once.
    ''' </summary>
    Private _innerList As BindingListEx(Of UnitItemViewModel)

    Public ReadOnly Property InnerList As BindingListEx(Of UnitItemViewModel)
        Get
            If _innerList Is Nothing Then
                _innerList = New BindingListEx(Of UnitItemViewModel)
                AddHandler _innerList.ListChanged, AddressOf OnInnerListChanged
            End If
            Return _innerList
        End Get
    End Property

    Public Sub AddNew()
        ' AddNew appends, since ItemCount is one past the last index.
        InsertItem(ItemCount, New UnitItemViewModel)
    End Sub

    Public Sub InsertItem(ByVal index As Integer, ByVal item As UnitItemViewModel)
        ' The item's PropertyChanging feeds the undo engine before each edit. The handler is
        ' hooked before the insert, so edits made while the list reacts are recorded too.
        AddHandler item.PropertyChanging, AddressOf OnItemPropertyChanging
        InnerList.Insert(index, item)
        SetChanged()
    End Sub

    Public Sub RemoveItem(ByVal item As UnitItemViewModel)
        ' The handler is unhooked so that edits to a removed item no longer reach the undo engine.
        RemoveHandler item.PropertyChanging, AddressOf OnItemPropertyChanging
        InnerList.Remove(item)
        SetChanged()
    End Sub

    Public Function GetItemAt(ByVal index As Integer) As UnitItemViewModel
        Return InnerList.Item(index)
    End Function

    Public Function IndexOfItem(ByVal item As UnitItemViewModel) As Integer
        Return InnerList.IndexOf(item)
    End Function

    Public Sub ClearItems()
        For Each item As UnitItemViewModel In InnerList
            ' The handlers are unhooked before Clear, because afterwards the items can no longer
            ' be reached from the list.
            RemoveHandler item.PropertyChanging, AddressOf OnItemPropertyChanging
        Next
        InnerList.Clear()
        SetChanged()
    End Sub

    Public Sub MoveItem(ByVal oldIndex As Integer, ByVal newIndex As Integer)
        InnerList.Move(oldIndex, newIndex)
        SetChanged()
    End Sub

    Public ReadOnly Property ItemCount() As Integer
        Get
            Return InnerList.Count
        End Get
    End Property

    ''' <summary>
    ''' Reads the shared units file; the load itself is not a change and cannot be undone.
    ''' </summary>
    Public Sub Load()
        Fill(AdminViewModel.Instance.DataService.LoadUnits(AdminViewModel.Instance.Settings.UnitsFile))
        ' Fill marked the list changed on each insert, so SetOld here makes the freshly read file
        ' count as saved.
        SetOld()
    End Sub

    ''' <summary>
    ''' The default units count as unsaved until Save.
    ''' </summary>
    Public Sub LoadDefault()
        Fill(AdminViewModel.Instance.DataService.GetDefaultUnits())
        ' This SetChanged comes after Fill, so the defaults still count as unsaved when Fill's own
        ' state is overwritten.
        SetChanged()
    End Sub

    Private Sub Fill(models As IEnumerable(Of UnitModel))
        ClearItems()
        For Each model As UnitModel In models
            ' Each model is appended, which keeps the source order, and each insert calls
            ' SetChanged, so callers set the final state after Fill.
            InsertItem(ItemCount, New UnitItemViewModel(model))
        Next
        ' The undo history is cleared, so the load cannot be undone and records about the old
        ' items are dropped.
        UndoEngine.Clear()
    End Sub

    Public Sub Save()
        AcceptChanges()
        ' Each item's model is written in list order to the units file named in the settings.
        AdminViewModel.Instance.DataService.SaveUnits(InnerList.Select(Function(t) t.GetModel()).ToList(), AdminViewModel.Instance.Settings.UnitsFile)
    End Sub

    Public Overrides Sub AcceptChanges()
        For Each item As UnitItemViewModel In InnerList
            item.AcceptChanges()
        Next
        SetOld()
    End Sub

    Public Overrides Sub RejectChanges()
        For Each item As UnitItemViewModel In InnerList
            item.RejectChanges()
        Next
        SetUnchanged()
    End Sub

    Public Overrides ReadOnly Property IsChanged As Boolean
        Get
            ' The list counts as changed if its make-up changed or if any single item was edited.
            Return MyBase.IsChanged OrElse InnerList.Any(Function(t) t.IsChanged)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return InnerList.GetEnumerator
    End Function

    Private Sub OnItemPropertyChanging(ByVal sender As Object, ByVal e As PropertyChangingEventArgs)
        ' The sender is the item, and the undo engine records that item together with the name of
        ' the property about to change.
        UndoEngine.AddUnit(sender, e.PropertyName)
    End Sub

    ''' <summary>
    ''' Every add, remove or move renumbers the items and gives new ones their parent.
    ''' </summary>
    Private Sub OnInnerListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
        ' After an insert at 0, each later item's index grows by one. Other change types, such as
        ' an item's own edit, do not renumber.
        If e.ListChangedType = ListChangedType.ItemAdded OrElse e.ListChangedType = ListChangedType.ItemDeleted OrElse e.ListChangedType = ListChangedType.ItemMoved Then
            For i = 0 To InnerList.Count - 1
                InnerList(i).SetIndex(i)
                InnerList(i).SetParent(Me)
            Next
        End If
    End Sub

End Class
