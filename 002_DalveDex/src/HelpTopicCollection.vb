Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices

''' <summary>
''' Ordered list of HelpTopic objects, exposed through the non-generic ICollection and IEnumerable
''' interfaces so that both COM clients and For Each can walk it.
''' </summary>
<ComClass(HelpTopicCollection.ClassId, HelpTopicCollection.InterfaceId, HelpTopicCollection.EventsId)>
Public Class HelpTopicCollection : Implements ICollection, IEnumerable

    'Required for COM asigned class 
    Public Const ClassId As String = "d7497a72-b045-46c4-9d03-98e718deb448"
    Public Const InterfaceId As String = "51f3cdd1-6317-447a-8c28-a52192d0ad7a"
    Public Const EventsId As String = "ef5d7ce8-0b61-4f53-98b8-c6e66e39a253"
    Private _innerlist As New List(Of HelpTopic)

    'Return a brand new topic 
    Public Function AddNew() As HelpTopic
        ' The topic is appended before it is returned, so the caller fills it in place, as
        ' HelpIndex.Load does inside a With block.
        Dim topic As New HelpTopic
        _innerlist.Add(topic)
        Return topic
    End Function
    'In case which you have already defined a topic 
    Public Sub Add(value As HelpTopic)
        ' No duplicate check: adding one instance twice lists it twice, and both entries are the
        ' same object.
        _innerlist.Add(value)
    End Sub
    'Remove a topic from the collection 
    Public Sub Remove(value As HelpTopic)
        ' Removes the first entry that is the same object as value, since HelpTopic does not
        ' override Equals; a topic that is absent leaves the list unchanged.
        _innerlist.Remove(value)
    End Sub
    Public ReadOnly Property Count() As Integer Implements ICollection.Count
        Get
            Return _innerlist.Count
        End Get
    End Property
    Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            Return CType(_innerlist, ICollection).SyncRoot
        End Get
    End Property
    Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
        Get
            Return False
        End Get
    End Property
    Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
        _innerlist.CopyTo(array, index)
    End Sub
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
        ' Changing the collection while this enumerator is in use makes its next step throw
        ' InvalidOperationException, as with any List(Of T) enumerator.
        Return CType(_innerlist, IEnumerable).GetEnumerator
    End Function
End Class
