' Hosts a rules file editor in a themed Syncfusion form. When the user closes the form with
' unsaved changes, it asks whether to save them. While the form is open, the shared undo dialog,
' if visible, is bound to the editor's undo engine, and it is unbound on close.
Imports Syncfusion.WinForms.Controls
Imports PELTENOR.UI.WinForms.Infrastructure

Public Class RulesFileEditorDialog
    Inherits SfForm

    Shared Sub New()
        ModuleInitializer.Initialize()
    End Sub

    Sub New()
        InitializeComponent()

        'Set form style for runtime theme.
        ModuleInitializer.SetFormRuntimeStyle(Me)
    End Sub

    Private Sub RulesEditorDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only user-initiated closes prompt. Cancel keeps the form open, Yes saves, and No closes
        ' without saving.
        If e.CloseReason = CloseReason.UserClosing Then
            If RulesFileEditor1.ViewModel.IsChanged Then
                Dim result = MessageBox.Show("Save changes to Rules?", My.Application.Info.Title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                If result = Windows.Forms.DialogResult.Cancel Then
                    e.Cancel = True
                ElseIf result = Windows.Forms.DialogResult.Yes Then
                    RulesFileEditor1.Save()
                End If
            End If
        End If


        ' This detaches the undo dialog from the editor's engine, mirroring the binding made on
        ' load.
        If AdminViewModel.Instance.UndoDialog.Visible Then
            AdminViewModel.Instance.UndoDialog.DataBind(Nothing)
        End If

    End Sub

    Private Sub RulesEditorDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The undo dialog is bound only when it is already visible.
        If AdminViewModel.Instance.UndoDialog.Visible Then
            AdminViewModel.Instance.UndoDialog.DataBind(Me.RulesFileEditor1.ViewModel.UndoEngine)
        End If
    End Sub
End Class
