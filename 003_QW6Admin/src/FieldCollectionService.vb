' Wraps a caller-supplied FieldViewModel collection and exposes it as an IQueryable for LINQ
' queries.
Imports System.Linq

Public Class FieldCollectionService

    Sub New(collection As ICollection(Of FieldViewModel))
        _collection = collection
    End Sub

    Private _collection As ICollection(Of FieldViewModel)

    Function GetFields() As IQueryable(Of FieldViewModel)
        Return _collection.AsQueryable()
    End Function

End Class
