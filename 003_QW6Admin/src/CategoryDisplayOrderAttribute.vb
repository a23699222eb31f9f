' A category attribute that prefixes the category name with one tab character per categoryOrdinal,
' so the ordinal becomes part of the name that categories are grouped and sorted by; the property
' ordinal is only stored.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

<ComVisible(False)>
Public Class CategoryDisplayOrderAttribute
    Inherits CategoryAttribute

    Public Sub New(categoryName As String, categoryOrdinal As Integer, Optional propertyOrdinal As Integer = 0)
        ' Example: ("Fields", 2) yields a category name of two tab characters followed by
        ' "Fields".
        MyBase.New(New String(ControlChars.Tab, categoryOrdinal) & categoryName)
        Me._categoryOrdinal = categoryOrdinal
        Me._propertyOrdinal = propertyOrdinal
    End Sub

    Public ReadOnly Property CategoryOrdinal As Integer
        Get
            Return _categoryOrdinal
        End Get
    End Property
    Private _categoryOrdinal As Integer

    Public ReadOnly Property PropertyOrdinal As Integer
        Get
            Return _propertyOrdinal
        End Get
    End Property
    Private _propertyOrdinal As Integer

End Class
