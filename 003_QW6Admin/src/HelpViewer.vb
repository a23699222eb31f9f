Public Class HelpViewer
    Public Property Caption As String
        Get
            ' Label text is the only storage.
            Return HelpCaptionLabel.Text
        End Get
        Set(ByVal value As String)
            HelpCaptionLabel.Text = value
        End Set
    End Property

    Public Property NavigateUrl As Uri
        Get
            ' Returns the browser's current address, not necessarily the last assigned value.
            Return HelpWebBrowser.Url
        End Get
        Set(ByVal value As Uri)
            HelpWebBrowser.Url = value
        End Set
    End Property

    Private _Caption As String

    Public Sub Navigate(url As Uri)
        ' A help file that is not installed is named in the caption line, and the page is left blank.
        If _Caption Is Nothing Then _Caption = Caption
        If url.IsFile AndAlso Not IO.File.Exists(url.LocalPath) Then
            Caption = _Caption & " - help file not found: " & url.LocalPath
            HelpWebBrowser.Navigate("about:blank")
        Else
            Caption = _Caption
            HelpWebBrowser.Navigate(url)
        End If
    End Sub
End Class
