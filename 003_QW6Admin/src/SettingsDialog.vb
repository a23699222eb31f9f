''' <summary>
''' Edits the program's own settings (help and references panels, window, sign-in) in a property
''' grid. OK keeps and saves the changes, Cancel takes them back.
''' </summary>
Public Class SettingsDialog
    Inherits OkCancelDialog

    Public Sub New()
        Text = "Settings"
        AddRow("", New PropertyGrid With {.SelectedObject = AdminViewModel.Instance.Settings, .Size = New Size(420, 420), .ToolbarVisible = False})
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        If DialogResult = DialogResult.OK Then
            AdminViewModel.Instance.Settings.AcceptChanges()
        Else
            AdminViewModel.Instance.Settings.RejectChanges()
        End If
        MyBase.OnFormClosed(e)
    End Sub

End Class
