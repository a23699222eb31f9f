' Hosts the statistics editor in a dialog. When the user closes the dialog with unsaved changes,
' it asks whether to save. While the shared undo dialog is visible, that dialog is bound to the
' editor's undo engine on load and unbound on close.
Imports PELTENOR.UI.WinForms.Infrastructure

Public Class StatisticsFileEditorDialog

    ''' <summary>
    ''' Runs once, before the first dialog is created.
    ''' </summary>
    Shared Sub New()
        ModuleInitializer.Initialize()
    End Sub

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ModuleInitializer.SetFormRuntimeStyle(Me)

    End Sub

    ''' <summary>
    ''' Cancel keeps the form open, Yes saves and then closes, and No closes without saving.
    ''' </summary>
    Private Sub StatisticsFileEditorDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing AndAlso StatisticsEditor1.ViewModel.IsChanged Then
            Dim result = MessageBox.Show("Save changes to statistics?", My.Application.Info.Title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            If result = DialogResult.Cancel Then
                e.Cancel = True
            ElseIf result = DialogResult.Yes Then
                StatisticsEditor1.Save()
            End If
        End If

        If AdminViewModel.Instance.UndoDialog.Visible Then
            AdminViewModel.Instance.UndoDialog.DataBind(Nothing)
        End If
    End Sub

    Private Sub StatisticsEditorDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
        If AdminViewModel.Instance.UndoDialog.Visible Then
            AdminViewModel.Instance.UndoDialog.DataBind(StatisticsEditor1.ViewModel.UndoEngine)
        End If
    End Sub

    Private Sub StatisticsEditor1_OnCloseButtonClicked(sender As Object, e As EventArgs) Handles StatisticsEditor1.OnCloseButtonClicked
        ' This goes through the FormClosing handler above.
        Close()
    End Sub

End Class
