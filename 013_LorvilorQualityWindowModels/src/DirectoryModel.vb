''' <summary>
''' Holds a directory's ID (default -1), file name, caption, user group names and its items.
''' DirectoryItems replaces a null backing set with an empty HashSet, so callers always get a set,
''' and only this class can assign it. The set matches items by reference, since DirectoryItemModel
''' defines no equality of its own.
''' </summary>
Public Class DirectoryModel
    Public Property DirectoryID As Integer = -1
    Public Property FileName As String = ""
    Public Property Caption As String = ""
    Public ReadOnly Property UserGroups As New List(Of String)
    Public Property DirectoryItems As ISet(Of DirectoryItemModel)
        Get
            If _DirectoryItems Is Nothing Then
                _DirectoryItems = New HashSet(Of DirectoryItemModel)
            End If
            Return _DirectoryItems
        End Get
        Private Set(value As ISet(Of DirectoryItemModel))
            _DirectoryItems = value
        End Set
    End Property
    Private _DirectoryItems As New HashSet(Of DirectoryItemModel)
End Class
