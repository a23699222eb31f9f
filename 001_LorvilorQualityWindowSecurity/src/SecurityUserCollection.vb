''' <summary>
''' Holds SecurityUser items in a private list that is filled only through the Friend Add method,
''' and exposes them by position, by case-insensitive name through Find, and through For Each. The
''' collection is its own enumerator: GetEnumerator resets the shared cursor to -1 and returns this
''' same instance, so overlapping loops over one collection share a single position. MoveNext
''' advances the cursor and reports whether it is still inside the list. Reading Current before the
''' first MoveNext or past the end raises ArgumentOutOfRangeException. Find returns the first match,
''' or Nothing when no name matches.
''' </summary>
<Runtime.InteropServices.Guid("1C5BEDD6-29C3-4983-A008-A5E2AA79FF97"), Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)>
Public Class SecurityUserCollection
    Implements ISecurityUserCollection, System.Collections.IEnumerable, System.Collections.IEnumerator


#Region " Properties "

    Private _innerList As System.Collections.Generic.List(Of SecurityUser)
    Private _index As Integer

#End Region


#Region " Internal Constructors "

    Friend Sub New()

        MyBase.New()
        Me._innerList = New System.Collections.Generic.List(Of SecurityUser)()
        Me._index = -1
    End Sub

#End Region


#Region " Public Methods "


#End Region


#Region " Private Methods "


#End Region


#Region " Friend Methods "

    Friend Sub Add(ByVal item As SecurityUser)

        Me._innerList.Add(item)
    End Sub

#End Region


    Public ReadOnly Property Count() As Integer Implements ISecurityUserCollection.Count
        Get
            Return Me._innerList.Count
        End Get
    End Property


    Public Default ReadOnly Property Item(ByVal index As Integer) As SecurityUser
        Get
            Return _innerList(index)
        End Get
    End Property

    Public Function Find(userName As String) As SecurityUser Implements ISecurityUserCollection.Find
        Return _innerList.FirstOrDefault(Function(t) t.UserName.Equals(userName, StringComparison.InvariantCultureIgnoreCase))
    End Function


    <Runtime.InteropServices.DispId(-4)>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Me._index = -1
        Return Me
    End Function


    Private ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Try
                Return _innerList(Me._index)
            Catch ex As Exception
                Throw New ArgumentOutOfRangeException()
            End Try
        End Get
    End Property


    Private Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        Me._index += 1
        Return (Me._index < Me._innerList.Count)
    End Function


    Private Sub Reset() Implements System.Collections.IEnumerator.Reset
        Me._index = -1
    End Sub

End Class
