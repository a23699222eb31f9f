''' <summary>
''' Passed to TabClosed after a page has been removed, with the index it had.
''' </summary>
Public Class TabClosedEventArgs
    Inherits EventArgs

    Public Sub New(index As Integer, page As TabPage)
        TabPageIndex = index
        TabPage = page
    End Sub

    Public ReadOnly Property TabPageIndex As Integer

    Public ReadOnly Property TabPage As TabPage
End Class
