' Builds a tree of popup nodes, each holding a growable row of string values and an optional key.
' Each node reaches its children through a PopupNodeCollection. On insert, the collection sets the
' child's parent and position, and it renumbers later siblings after inserts and removals. It also
' raises CollectionChanged for adds, removals, replacements and clears. NextNode, PreviousNode and
' Level navigate by those Index and Parent links, and the PopupViewModel is looked up by walking
' Parent links to the top node.
Imports System.Collections.Specialized

Public Class PopupNode
    Private _parentNode As PopupNode
    Private _key As Object
    Private _index As Integer
    Private _childNodes As PopupNodeCollection
    Private _values As Array
    Private _popup As PopupViewModel

    ''' <summary>
    ''' Does not create child nodes. Nodes creates them on demand.
    ''' </summary>
    Friend Sub New(popup As PopupViewModel)
        ' Stored here so that any descendant whose top node is this one finds it through
        ' FindPopup.
        _popup = popup
        _values = Array.CreateInstance(GetType(String), 0)
    End Sub

    Public Sub New()
        ' Index starts at -1 to mark a node not yet placed in a collection; AddInternal sets its
        ' real position.
        _values = Array.CreateInstance(GetType(String), 0)
        _childNodes = New PopupNodeCollection(Me)
        AddHandler _childNodes.CollectionChanged, AddressOf ChildNodesCollectionChanged
        _index = -1
        _key = Nothing
    End Sub

    Public ReadOnly Property Index() As Integer
        Get
            Return _index
        End Get
    End Property

    ''' <summary>
    ''' Counts parent links recursively: a top node is 0, its children 1, and their children 2.
    ''' </summary>
    Public ReadOnly Property Level() As Integer
        Get
            If Parent Is Nothing Then
                Return 0
            Else
                Return Parent.Level + 1
            End If
        End Get
    End Property

    Public Property Key() As Object
        Get
            Return _key
        End Get
        Set
            If Me._key <> Value Then
                Me._key = Value
            End If
        End Set
    End Property

    Default Public Property Values(ByVal index As Integer) As String
        Get
            Return _values(index)
        End Get
        Set
            ' Writing past the end grows the array to index + 1. On an empty node, setting index 2
            ' leaves positions 0 and 1 as Nothing, while reading a position beyond the length
            ' raises an index error.
            If index + 1 > _values.Length Then
                Array.Resize(Of String)(_values, index + 1)
            End If
            _values(index) = Value
        End Set
    End Property

    Public ReadOnly Property Parent() As PopupNode
        Get
            Return _parentNode
        End Get
    End Property

    Public ReadOnly Property FirstNode() As PopupNode
        Get
            If Nodes.Count = 0 Then
                Return Nothing
            Else
                Return Nodes(0)
            End If
        End Get
    End Property

    Public ReadOnly Property LastNode() As PopupNode
        Get
            If Nodes.Count = 0 Then
                Return Nothing
            Else
                Return Nodes(Nodes.Count - 1)
            End If
        End Get
    End Property

    Public ReadOnly Property NextNode() As PopupNode
        Get
            ' Read from the parent's collection at Index + 1, so it needs a parent and an Index
            ' kept current by the collection; the last child gets Nothing.
            Dim nextIdx As Integer = Me.Index + 1
            If nextIdx < Me.Parent.Nodes.Count Then
                Return Me.Parent.Nodes(nextIdx)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property PreviousNode() As PopupNode
        Get
            ' The upper check keeps Index - 1 inside the parent's list; a first child (Index 0) or
            ' an unplaced node (-1) gets Nothing.
            If Me.Index > 0 AndAlso Me.Index <= Me.Parent.Nodes.Count Then
                Return Me.Parent.Nodes(Me.Index - 1)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Nodes() As PopupNodeCollection
        Get
            ' Created on demand for nodes built with the Friend constructor; this path does not
            ' attach the ChildNodesCollectionChanged handler.
            If (_childNodes Is Nothing) Then
                _childNodes = New PopupNodeCollection(Me)
            End If
            Return Me._childNodes
        End Get
    End Property

    Public ReadOnly Property Popup() As PopupViewModel
        Get
            If _popup Is Nothing Then
                _popup = FindPopup()
            End If
            Return _popup
        End Get
    End Property

    ''' <summary>
    ''' Climbs Parent links to the top node and returns that node's popup. Popup caches the answer
    ''' in this node on first read, so a node later moved under another top node keeps its first
    ''' answer.
    ''' </summary>
    Private Function FindPopup() As PopupViewModel
        Dim root As PopupNode = Me
        While root.Parent IsNot Nothing
            root = root.Parent
        End While
        Return root._popup
    End Function

    ''' <summary>
    ''' SetIndex and SetParent are Friend, so code outside this assembly cannot change a node's
    ''' position or owner.
    ''' </summary>
    Friend Sub SetIndex(ByVal index As Integer)
        Me._index = index
    End Sub

    Friend Sub SetParent(ByVal parent As PopupNode)
        Me._parentNode = parent
    End Sub

    Private Sub ChildNodesCollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
    End Sub

End Class

Public Class PopupNodeCollection
    Inherits CollectionBase
    Implements INotifyCollectionChanged

    Private _owner As PopupNode

    Friend Sub New(ByVal owner As PopupNode)
        _owner = owner
    End Sub

    Public Sub Add(ByVal node As PopupNode)
        AddInternal(node, Me.Count)
    End Sub

    ''' <summary>
    ''' The node comes from the public constructor, so it already owns a child collection; it is
    ''' placed at the end.
    ''' </summary>
    Public Function AddNew() As PopupNode
        Dim node As New PopupNode

        AddInternal(node, Me.Count)
        Return node
    End Function

    Public Sub Remove(ByVal node As PopupNode)
        ' CollectionBase then calls OnRemoveComplete, which renumbers the followers and raises
        ' Remove; the removed node keeps its old Parent and Index.
        MyBase.List.Remove(node)
    End Sub

    Public Sub Insert(ByVal node As PopupNode, ByVal index As Integer)
        AddInternal(node, index)
    End Sub

    Private Sub AddInternal(ByVal node As PopupNode, ByVal index As Integer)
        ' List.Insert runs OnInsertComplete and raises Add before the next lines, so handlers see
        ' the node before its Parent and Index are set. Inserting at 1 into nodes 0, 1, 2 then
        ' moves the former 1 and 2 to 2 and 3.
        MyBase.List.Insert(index, node)
        node.SetParent(_owner)
        node.SetIndex(index)
        Reindex(index + 1)
    End Sub

    Private Sub Reindex(ByVal start As Integer)
        ' Rewrites each Index from start to the end so that it matches the node's list position.
        For i As Integer = start To Me.Count - 1
            CType(MyBase.List(i), PopupNode).SetIndex(i)
        Next
    End Sub

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        MyBase.OnInsert(index, value)
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        MyBase.OnRemove(index, value)

    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        MyBase.OnSet(index, oldValue, newValue)
    End Sub

    Protected Overrides Sub OnClearComplete()
        MyBase.OnClearComplete()

        ' Clear reports a single Reset rather than one removal per node, and leaves the cleared
        ' nodes' Parent and Index unchanged.
        RaiseEvent CollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
    End Sub

    Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
        MyBase.OnRemoveComplete(index, value)
        ' Renumbering comes before the event, so handlers see closed-up indexes: removing index 1
        ' from four nodes turns the former 2 and 3 into 1 and 2.
        Reindex(index)

        RaiseEvent CollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, value, index))
    End Sub

    Protected Overrides Sub OnSetComplete(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        MyBase.OnSetComplete(index, oldValue, newValue)

        ' Reached when a child is replaced through the list indexer. The event carries the new
        ' item before the old one, but this path does not set the new node's Parent or Index.
        RaiseEvent CollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Replace, newValue, oldValue, index))
    End Sub

    Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
        MyBase.OnInsertComplete(index, value)

        RaiseEvent CollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, value, index))
    End Sub

    Public Event CollectionChanged As NotifyCollectionChangedEventHandler Implements INotifyCollectionChanged.CollectionChanged
End Class
