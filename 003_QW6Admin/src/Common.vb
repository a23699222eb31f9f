' Shared helper types that do not depend on each other: cancellable event arguments that carry an
' item index, a string dictionary that is given XREF and CATEGORY keys when built, and a
' recent-file entry that wraps file metadata, with a hash-set collection to hold such entries.
Imports System.Windows.Forms

Public Class BindingListExCancelEventArgs
    Inherits System.ComponentModel.CancelEventArgs

    Dim _itemIndex As Integer

    Public Sub New(cancel As Boolean, itemIndex As Integer)
        MyBase.New(cancel)
        _itemIndex = itemIndex
    End Sub

    Public ReadOnly Property ItemIndex As Integer
        Get
            Return _itemIndex
        End Get
    End Property
End Class

Public Class PropertiesDictionary
    Inherits Dictionary(Of String, String)


    Public Sub New()
        Me.New("", "")
    End Sub

    ''' <summary>
    ''' Both keys are new to an empty dictionary, so Add cannot hit a duplicate key here.
    ''' </summary>
    Public Sub New(xRef As String, category As String)
        MyBase.New()
        Me.Add("XREF", xRef)
        Me.Add("CATEGORY", category)
    End Sub


    ''' <summary>
    ''' Copied entries take precedence; XREF or CATEGORY is added as an empty string only when the
    ''' source lacks it.
    ''' </summary>
    Public Sub New(dictionary As IDictionary(Of String, String))
        MyBase.New(dictionary)
        If Not Me.ContainsKey("XREF") Then
            Me.Add("XREF", "")
        End If
        If Not Me.ContainsKey("CATEGORY") Then
            Me.Add("CATEGORY", "")
        End If
    End Sub


    ''' <summary>
    ''' Returns an empty string whatever the contents, so anything that displays the dictionary
    ''' through ToString shows a blank.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ""
    End Function
End Class

''' <summary>
''' RecentFile has no Equals or GetHashCode override, so the set compares entries by reference and
''' two entries for the same path are both kept.
''' </summary>
Public Class RecentFilesCollection
    Inherits HashSet(Of RecentFile)

    Public Sub New()
        MyBase.New()
    End Sub
End Class

Public Class RecentFile

    ''' <summary>
    ''' FileInfo caches its state on first access, so Exists and the dates reflect that first read.
    ''' </summary>
    Private _fi As IO.FileInfo
    Public Sub New(fileName As String)
        _fi = New IO.FileInfo(fileName)
    End Sub

    Public ReadOnly Property FileName As String
        Get
            Return _fi.FullName
        End Get
    End Property

    Public ReadOnly Property PathName As String
        Get
            Return _fi.DirectoryName
        End Get
    End Property

    Public ReadOnly Property Exists As Boolean
        Get
            Return _fi.Exists
        End Get
    End Property

    Public ReadOnly Property LastModified As Date
        Get
            Return _fi.LastWriteTime
        End Get
    End Property

    Public ReadOnly Property LastAccessed As Date
        Get
            Return _fi.LastAccessTime
        End Get
    End Property
End Class
