' Extends BindingList so bound views get extra list operations and notifications: range add and
' insert, a single-event move, a cancellable event before each removal, and an event before each
' insert or removal. It also supports sorting on any item property. The parameterless and
' IEnumerable constructors wrap a new List(Of T), which the sort needs. ITypedList tells binding
' controls to use the browsable properties of T.
Imports System.ComponentModel

Public Class BindingListEx(Of T)
    Inherits BindingList(Of T)
    Implements ITypedList

    ''' <summary>
    ''' Backed by a new List(Of T), so ApplySortCore can sort it in place.
    ''' </summary>
    Sub New()
        MyBase.New(New List(Of T))
    End Sub

    Sub New(collection As IEnumerable(Of T))
        MyBase.New(New List(Of T)(collection))
    End Sub

    ''' <summary>
    ''' Uses the caller's list as is; if it is not a List(Of T), sorting records the property and
    ''' direction but leaves the order unchanged.
    ''' </summary>
    Sub New(list As IList(Of T))
        MyBase.New(list)
    End Sub

    Protected Overrides Sub InsertItem(index As Integer, item As T)
        OnListChanging()
        MyBase.InsertItem(index, item)
    End Sub

    ''' <summary>
    ''' Add goes through the overridden InsertItem, so every item raises its own ListChanging and
    ''' ListChanged events.
    ''' </summary>
    Public Sub AddRange(collection As IEnumerable(Of T))
        Dim item As T
        For Each item In collection
            MyBase.Add(item)
        Next
    End Sub

    ''' <summary>
    ''' The index moves forward after each item so the items keep their order; inserting {a, b} at 2
    ''' puts a at 2 and b at 3.
    ''' </summary>
    Public Sub InsertRange(index As Integer, collection As IEnumerable(Of T))
        Dim idx As Integer = index
        Dim item As T
        For Each item In collection
            InsertItem(idx, item)
            idx += 1
        Next
    End Sub

    ''' <summary>
    ''' Edits Items directly, so there is no per-step add or remove notice, then reports one
    ''' ItemMoved. newIndex counts positions after the removal: Move(0, 2) on [a, b, c] gives [b, c,
    ''' a]. Only the moved item's IListItemIndex.Index is updated.
    ''' </summary>
    Public Sub Move(oldIndex As Integer, newIndex As Integer)
        Dim item = Me.Items(oldIndex)
        RaiseListChangedEvents = False
        Me.Items.RemoveAt(oldIndex)
        Me.Items.Insert(newIndex, item)
        If TypeOf item Is IListItemIndex Then
            DirectCast(item, IListItemIndex).Index = newIndex
        End If
        RaiseListChangedEvents = True
        MyBase.OnListChanged(New ListChangedEventArgs(ListChangedType.ItemMoved, newIndex, oldIndex))
    End Sub

    ''' <summary>
    ''' A BeforeRemoveItem handler can set Cancel; when it does, the item stays and ListChanging is
    ''' not raised.
    ''' </summary>
    Protected Overrides Sub RemoveItem(index As Integer)
        Dim args As New BindingListExCancelEventArgs(False, index)
        OnBeforeRemoveItem(args)
        If Not args.Cancel Then
            OnListChanging()
            MyBase.RemoveItem(index)
        End If
    End Sub

    ''' <summary>
    ''' listAccessors is ignored, and properties of T marked Browsable(False) are left out of bound
    ''' columns.
    ''' </summary>
    Private Function GetItemProperties(listAccessors() As PropertyDescriptor) As PropertyDescriptorCollection Implements ITypedList.GetItemProperties
        Return TypeDescriptor.GetProperties(GetType(T), {BrowsableAttribute.Default})
    End Function

    Private Function GetListName(listAccessors() As PropertyDescriptor) As String Implements ITypedList.GetListName
        Return ""
    End Function

    Public Event BeforeRemoveItem(sender As Object, e As BindingListExCancelEventArgs)
    Public Event ListChanging(sender As Object, e As EventArgs)

    Protected Sub OnBeforeRemoveItem(args As BindingListExCancelEventArgs)
        RaiseEvent BeforeRemoveItem(Me, args)
    End Sub

    Protected Sub OnListChanging()
        RaiseEvent ListChanging(Me, EventArgs.Empty)
    End Sub

#Region "Implement Sorting"

    Private _isSorted As Boolean = False
    Private _sortProperty As PropertyDescriptor
    Private _sortDirection As ListSortDirection = ListSortDirection.Ascending

    Protected Overrides ReadOnly Property SupportsSortingCore() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property IsSortedCore() As Boolean
        Get
            Return _isSorted
        End Get
    End Property

    Protected Overrides ReadOnly Property SortDirectionCore() As ListSortDirection
        Get
            Return _sortDirection
        End Get
    End Property

    Protected Overrides ReadOnly Property SortPropertyCore() As PropertyDescriptor
        Get
            Return _sortProperty
        End Get
    End Property

    ''' <summary>
    ''' The property and direction are stored before the backing list is checked, so they are kept
    ''' even when no sort happens.
    ''' </summary>
    Protected Overrides Sub ApplySortCore(prop As PropertyDescriptor, direction As ListSortDirection)
        _sortProperty = prop
        _sortDirection = direction

        Dim list = TryCast(Me.Items, List(Of T))
        If list Is Nothing Then
            Return
        End If

        list.Sort(AddressOf Compare)

        _isSorted = True
        'fire an event that the list has been changed.
        OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
    End Sub

    ''' <summary>
    ''' Clears the sort state only: the current item order stays as it is and no event is raised.
    ''' </summary>
    Protected Overrides Sub RemoveSortCore()
        _isSorted = False
        _sortProperty = Nothing
        _sortDirection = ListSortDirection.Ascending
    End Sub

    ''' <summary>
    ''' Descending order negates the result; a -1 from OnCompare (lhs first) becomes 1.
    ''' </summary>
    Private Function Compare(lhs As T, rhs As T) As Integer
        Dim result = OnCompare(lhs, rhs)
        'invert if descending
        If _sortDirection = ListSortDirection.Descending Then
            result = -result
        End If
        Return result
    End Function

    ''' <summary>
    ''' Values are compared in this order: Nothing sorts first, then IComparable on the left value,
    ''' then Equals, then ToString. For two non-comparable values that print "B" and "A", the result
    ''' is positive.
    ''' </summary>
    Private Function OnCompare(lhs As T, rhs As T) As Integer
        Dim lhsValue = _sortProperty.GetValue(lhs)
        Dim rhsValue = _sortProperty.GetValue(rhs)
        'Nothing is always less
        If lhsValue Is Nothing AndAlso rhsValue Is Nothing Then
            Return 0
        ElseIf lhsValue Is Nothing Then
            Return -1
        ElseIf rhsValue Is Nothing Then
            Return 1
        ElseIf TypeOf lhsValue Is IComparable Then
            'When the value supports IComparable, then call CompareTo
            Return CType(lhsValue, IComparable).CompareTo(rhsValue)
        ElseIf lhsValue.Equals(rhsValue) Then
            'When equality comparer then return equality
            Return 0
        Else
            'Else just compare the values' ToString results
            Return lhsValue.ToString.CompareTo(rhsValue.ToString)
        End If
    End Function

#End Region
End Class
