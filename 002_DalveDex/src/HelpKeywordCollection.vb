Imports System.Runtime.InteropServices

''' <summary>
''' Keeps a topic's keywords as plain strings in the order they were added, with duplicates allowed;
''' ParseAdd with a comma and ToString use the same format, which lets HelpIndex save and reload the
''' list.
''' </summary>
<ComClass(HelpKeywordCollection.ClassId, HelpKeywordCollection.InterfaceId, HelpKeywordCollection.EventsId)>
Public Class HelpKeywordCollection
    Implements ICollection, IEnumerable
    'Required for COM asigned class 
    Public Const ClassId As String = "733131F0-2B22-4842-B3DD-E4ABE64FD8EA"
    Public Const InterfaceId As String = "8DC14F42-32DA-41FD-BE36-2DB741117698"
    Public Const EventsId As String = "047B3AF0-1E66-46F9-A767-AC20F6773B1F"

    'simply a collection of key strings 
    Private _keywords As New ArrayList
    'Add keywords by value (string) 
    Public Sub Add(value As String)
        _keywords.Add(value)
    End Sub
    'Parses string of keywords delimited by the given delimiter
    Public Sub ParseAdd(values As String, delimiter As String)
        ' Pieces are added as split, without trimming: "help, index" gives "help" and " index",
        ' and an empty string adds one empty keyword.
        _keywords.AddRange(values.Split(delimiter))
    End Sub
    'Remove all keywords 
    Public Sub Clear()
        _keywords.Clear()
    End Sub
    'Case-insensitive keyword match 
    Public Function Contains(value As String) As Boolean
        ' Returns True at the first keyword equal to value under invariant culture ignoring case,
        ' so "Index" matches "index" but not " index"; an empty list gives False.
        For Each keyword As String In _keywords
            If keyword.Equals(value, StringComparison.InvariantCultureIgnoreCase) Then Return True
        Next
        Return False
    End Function
    Public ReadOnly Property Count() As Integer Implements ICollection.Count
        Get
            Return _keywords.Count
        End Get
    End Property
    'Collection Methods 
    Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            Return _keywords.SyncRoot
        End Get
    End Property
    'Collection Methods 
    Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
        Get
            ' Reports False because no member here takes a lock; callers sharing one instance
            ' across threads must lock on SyncRoot themselves.
            Return False
        End Get
    End Property

    Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
        _keywords.CopyTo(array, index)
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
        Return _keywords.GetEnumerator
    End Function

    ''' <summary>
    ''' Joins with commas and no spaces; a keyword that itself holds a comma comes back as two
    ''' keywords after a Save and Load.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Join(",", _keywords.ToArray)
    End Function
End Class
