''' <summary>
''' Two log files exist for one application: the user picks the one to keep. The other is kept as
''' the backup file.
''' </summary>
Public Class LogCopyDialog
    Inherits OkCancelDialog

    Private ReadOnly _Actual As RadioButton
    Private ReadOnly _ActualFileName As String
    Private ReadOnly _ExpectedFileName As String

    Public Sub New(actualFileName As String, expectedFileName As String, backupFileName As String)
        Text = "Log File"
        _ActualFileName = actualFileName
        _ExpectedFileName = expectedFileName
        AddRow("", New Label With {.Text = $"The application's log is at {expectedFileName}, and an older log is at {actualFileName}.{vbCrLf}Which one should be kept? The other is saved as {backupFileName}.", .AutoSize = True, .MaximumSize = New Size(500, 0)})
        _Actual = AddRow("", New RadioButton With {.Text = actualFileName, .AutoSize = True})
        AddRow("", New RadioButton With {.Text = expectedFileName, .AutoSize = True, .Checked = True})
    End Sub

    Public ReadOnly Property SelectedFile As String
        Get
            Return If(_Actual.Checked, _ActualFileName, _ExpectedFileName)
        End Get
    End Property

End Class
