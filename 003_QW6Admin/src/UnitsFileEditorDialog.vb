' Hosts the units editor in a dialog. The editor's own Close decides whether a user close may go
' ahead. While the shared undo dialog is visible, that dialog is bound to the editor's undo engine
' on load and unbound on close.
Imports PELTENOR.UI.WinForms.Infrastructure

Public Class UnitsFileEditorDialog

    Shared Sub New()
        ModuleInitializer.Initialize()
    End Sub

    Sub New()
        MyBase.New()

        ' This call is required by the Window Form Designer
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ModuleInitializer.SetFormRuntimeStyle(Me)

    End Sub

    ''' <summary>
    ''' When the close is cancelled, the base method is skipped, so FormClosing handlers are not
    ''' raised and the undo dialog stays bound.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If e.CloseReason = CloseReason.UserClosing AndAlso Not UnitsFileEditor1.Close() Then
            e.Cancel = True
        Else
            If AdminViewModel.Instance.UndoDialog.Visible Then
                AdminViewModel.Instance.UndoDialog.DataBind(Nothing)
            End If
            MyBase.OnFormClosing(e)
        End If
    End Sub

    ''' <summary>
    ''' Binds before MyBase.OnLoad so that Load handlers already see the undo dialog bound.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        If AdminViewModel.Instance.UndoDialog.Visible Then
            AdminViewModel.Instance.UndoDialog.DataBind(UnitsFileEditor1.ViewModel.UndoEngine)
        End If
        MyBase.OnLoad(e)
    End Sub

    Private Sub UnitsFileEditor1_OnCloseButtonClicked(sender As Object, e As EventArgs) Handles UnitsFileEditor1.OnCloseButtonClicked
        Me.Close()
    End Sub

End Class
