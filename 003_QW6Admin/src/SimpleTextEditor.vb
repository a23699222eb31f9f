''' <summary>
''' On load, titles the form after the current application's message log file name and loads that
''' log's absolute path into the embedded editor.
''' </summary>
Public Class SimpleTextEditor
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Text = "Text Editor - " & AdminViewModel.Instance.CurrentApplication.MessageLogFileName
        TextFileEditor1.FileName = AdminViewModel.Instance.CurrentApplication.GetMessageLogAbosultePath()
        TextFileEditor1.LoadFile()
    End Sub

End Class
