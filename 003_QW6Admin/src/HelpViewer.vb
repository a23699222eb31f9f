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

    Public Sub Navigate(url As Uri)
        HelpWebBrowser.Navigate(url)
    End Sub
End Class
