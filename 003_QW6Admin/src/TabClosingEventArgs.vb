' Carries the index and page of a tab about to close to TabClosing handlers, and carries Cancel
' back to TabControlEx.CloseTab, which keeps the page when Cancel is True.
Imports System.Windows.Forms
Public Class TabClosingEventArgs
    Inherits EventArgs

    Private _TabPageIndex As Integer
    Private _TabPage As TabPage
    Private _Cancel As Boolean

    Public Sub New(index As Integer, page As TabPage)
        _TabPageIndex = index
        _TabPage = page
        _Cancel = False
    End Sub

    Public ReadOnly Property TabPageIndex() As Integer
        Get
            Return _TabPageIndex
        End Get
    End Property

    Public ReadOnly Property TabPage() As System.Windows.Forms.TabPage
        Get
            Return _TabPage
        End Get
    End Property

    ''' <summary>
    ''' Starts False and is read once after every handler has run, so when several handlers set it,
    ''' the last one decides.
    ''' </summary>
    Public Property Cancel() As Boolean
        Get
            Return _Cancel
        End Get
        Set(ByVal value As Boolean)
            _Cancel = value
        End Set
    End Property
End Class
