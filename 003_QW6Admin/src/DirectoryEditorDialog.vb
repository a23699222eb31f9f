' Hosts a directory file editor control and routes menu, toolbar and button commands to it: new,
' open, save, save as, undo, help and desktop shortcut creation. The view model is always read
' from the hosted editor, so the changed flag, new status, file name and caption all live there.
' When the user closes the form with unsaved changes, it asks whether to save, discard or cancel,
' and stays open if saving did not clear the changed flag.
Imports System.ComponentModel
Imports PELTENOR.Core.Presentation
Imports PELTENOR.UI.WinForms.Infrastructure

Public Class DirectoryEditorDialog

    ''' <summary>
    ''' Runs once per application domain, before the first dialog is built, so module setup precedes
    ''' any instance code.
    ''' </summary>
    Shared Sub New()
        ModuleInitializer.Initialize()
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Called after InitializeComponent so the designer-created controls exist when the style
        ' is applied.
        ModuleInitializer.SetFormRuntimeStyle(Me)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ToolStrip1.UseCustomToolstripRenderer()
        ' Rebinds the undo dialog to this editor's undo engine only when that dialog is already
        ' showing.
        If AdminViewModel.Instance.UndoDialog.Visible Then
            AdminViewModel.Instance.UndoDialog.DataBind(ViewModel.UndoEngine)
        End If
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub DirectoryEditorDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Close() called from code also reports UserClosing, so the Cancel and Exit handlers reach
        ' this prompt too; closes for other reasons skip it.
        If e.CloseReason = CloseReason.UserClosing Then
            If ViewModel.IsChanged Then
                Select Case SavePrompt()
                    Case DialogResult.Yes
                        ' A new file has no name yet, so it goes through SaveAs instead of Save.
                        If ViewModel.IsNew Then
                            DirectoryFileEditor1.SaveAs()
                        Else
                            DirectoryFileEditor1.Save()
                        End If
                        ' If the save did not clear IsChanged, for example because it was
                        ' abandoned, the close is cancelled so the edits stay open.
                        If ViewModel.IsChanged Then
                            e.Cancel = True
                        End If
                    Case DialogResult.No
                        ' Discards the edits in the view model before the form closes.
                        ViewModel.RejectChanges()
                    Case DialogResult.Cancel
                        e.Cancel = True
                End Select
            End If
        End If
    End Sub


    ''' <summary>
    ''' Evaluated on each access, so it follows whichever view model the editor holds at that
    ''' moment.
    ''' </summary>
    Private ReadOnly Property ViewModel As DirectoryViewModel
        Get
            Return DirectoryFileEditor1.ViewModel
        End Get
    End Property


    Private Function SavePrompt() As DialogResult
        ' Button1 makes Yes the default answer.
        Return MessageBox.Show("Save changes to this Directory file?", My.Application.Info.Title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
    End Function

    Private Sub OnCreateNew(sender As Object, e As EventArgs) Handles CreateNewToolStripMenuItem.Click, NewToolStripButton.Click
        DirectoryFileEditor1.CreateNew()
    End Sub

    Private Sub OnOpenExisting(sender As Object, e As EventArgs) Handles OpenToolStripButton.Click, OpenExistingToolStripMenuItem.Click
        DirectoryFileEditor1.OpenExisting()
    End Sub

    Private Sub OnSave(sender As Object, e As EventArgs) Handles SaveToolStripMenuItem.Click, SaveToolStripButton.Click, SaveButton.Click
        DirectoryFileEditor1.Save()
    End Sub

    Private Sub SaveAsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveAsToolStripMenuItem.Click
        DirectoryFileEditor1.SaveAs()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub OnViewModelPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
    End Sub

    Private Sub Panel1_Paint(sender As Object, e As PaintEventArgs) Handles Panel1.Paint
        ' A shadow line along the top edge with a highlight line one pixel below gives the panel
        ' an etched separator.
        e.Graphics.DrawLine(
            SystemPens.ButtonShadow,
            Panel1.ClientRectangle.Left,
            Panel1.ClientRectangle.Top,
            Panel1.ClientRectangle.Right,
            Panel1.ClientRectangle.Top)
        e.Graphics.DrawLine(
            SystemPens.ButtonHighlight,
            Panel1.ClientRectangle.Left,
            Panel1.ClientRectangle.Top + 1,
            Panel1.ClientRectangle.Right,
            Panel1.ClientRectangle.Top + 1)
    End Sub

    Private Sub UndoToolStripButton_Click(sender As Object, e As EventArgs) Handles UndoToolStripButton.Click
        ' Undo is attempted only when the engine reports something to undo.
        If DirectoryFileEditor1.ViewModel.UndoEngine.CanUndo() Then
            DirectoryFileEditor1.ViewModel.UndoEngine.Undo()
        End If
    End Sub

    Private Sub CreateDesktopShortcutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CreateDesktopShortcutToolStripMenuItem.Click
        ' The file name is checked before the caption, so a dialog lacking both reports only the
        ' file name.
        If String.IsNullOrEmpty(DirectoryFileEditor1.ViewModel.FileName) Then
            MessageBox.Show("Invalid directory file name.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf String.IsNullOrEmpty(DirectoryFileEditor1.ViewModel.Caption) Then
            MessageBox.Show("Invalid directory file caption.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            ' Whatever string CreateShortCut returns is shown to the user as the outcome.
            MessageBox.Show(Utils.CreateShortCut(DirectoryFileEditor1.ViewModel.FileName, DirectoryFileEditor1.ViewModel.Caption), My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub HelpToolStripButton_Click(sender As Object, e As EventArgs) Handles HelpToolStripButton.Click
        ViewModel.ShowHelpFile()
    End Sub

    Private Sub ContentsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ContentsToolStripMenuItem.Click
        ViewModel.ShowHelpFile()
    End Sub
End Class
