''' <summary>
''' Renames the current application: a new file name and title.
''' </summary>
Public Class RenameDialog
    Inherits OkCancelDialog

    Private ReadOnly _FileName As TextBox
    Private ReadOnly _Title As TextBox

    Public Sub New()
        Text = "Rename Application"
        Dim application = AdminViewModel.Instance.CurrentApplication
        ' The browse button starts from the current name and its folder, and a non-empty pick
        ' replaces the text.
        _FileName = AddRow("File name:", New TextBox With {.Text = application.FileName}, Function() Utils.GetSaveFileName(Me, Text, _FileName.Text, Utils.GetPathPart(_FileName.Text)))
        _Title = AddRow("Title:", New TextBox With {.Text = application.Title})
    End Sub

    Protected Overrides Function ValidateInput() As String
        If Not Utils.IsValidPath(_FileName.Text) Then Return "The file name is not valid."
        If Utils.FileExists(_FileName.Text) Then Return "A file with this name exists already."
        Try
            ' The rename happens inside the OK check. If it throws, its message keeps the dialog
            ' open. If it succeeds, the dialog closes with the application already renamed.
            AdminViewModel.Instance.CurrentApplication.Rename(_FileName.Text, _Title.Text)
            Return Nothing
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

End Class
