' Wraps a Scintilla editor as an embeddable plain-text editor with menu, toolbar and status bar
' commands for opening, saving, editing, printing and formatting. Menu and toolbar click handlers
' only forward to the OnXxxClicked methods, which share one pattern: check the editor's modified
' flag, ask whether to save, and stop if the user cancels or the save did not clear the flag. File
' I/O goes through LoadFile and SaveFile, both driven by the FileName property, so a path must be
' assigned before either is called. The status bar mirrors the current file name and caret
' position.
Imports System.IO
Imports System.Text

Public Class TextFileEditor

    Public Property StatusStripVisible() As Boolean
        Get
            Return StatusStrip1.Visible
        End Get
        Set(ByVal value As Boolean)
            StatusStrip1.Visible = value
        End Set
    End Property

    Public Property MenuStripVisible() As Boolean
        Get
            Return MenuStrip1.Visible
        End Get
        Set(ByVal value As Boolean)
            MenuStrip1.Visible = value
        End Set
    End Property

    Private _FileName As String
    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and "" as equal, so moving between them does not
            ' refresh the status label.
            If _FileName = value Then
                Return
            End If
            _FileName = value
            OnFileNameChanged()
        End Set
    End Property

    ''' <summary>
    ''' When True, New only empties the text, with no save prompt, and keeps the current file name
    ''' and modified flag.
    ''' </summary>
    Public Property NewClearsText() As Boolean = True

#Region "Menu Click Event Handlers"

    Private Sub OnFileNameChanged()
        FileNameStatusLabel.Text = FileName
    End Sub

    Private Sub OnOpenClicked()
        ' After a Yes answer, the modified flag is checked again: a cancelled Save dialog or a
        ' failed save leaves it set, so the open is abandoned and the edits are kept.
        If IsModified() Then
            Select Case ConfirmSave()
                Case DialogResult.Cancel
                    Return
                Case DialogResult.Yes
                    OnSaveClicked()
                    If IsModified() Then
                        Return
                    End If
                Case DialogResult.No
                    ' Text is cleared here before the Open dialog appears, so cancelling that
                    ' dialog still leaves an empty editor.
                    ResetEditorText()
            End Select
        End If
        ' Display open file dialog
        Using dialog As New OpenFileDialog
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                FileName = dialog.FileName
                LoadFile()
            End If
        End Using
    End Sub

    Private Sub OnNewClicked()
        If NewClearsText Then
            ResetEditorText()
        Else
            If IsModified() Then
                Select Case ConfirmSave()
                    Case DialogResult.Cancel
                        Return
                    Case DialogResult.Yes
                        OnSaveClicked()
                        If IsModified() Then
                            Return
                        End If
                End Select
            End If
            ' Reached after a No answer, a successful save or an unmodified document; the flag and
            ' name are cleared so the next Save prompts for a new path.
            ResetEditorText()
            ResetEditorModified()
            FileName = ""
        End If
    End Sub

    Private Sub OnSaveClicked()
        ' Unnamed documents fall back to the Save As dialog; a cancelled dialog returns an empty
        ' string, which leaves FileName empty and skips the write.
        If String.IsNullOrEmpty(FileName) Then
            ' If the file hasn't already been named, name it!
            FileName = GetSaveFileName()
            If String.IsNullOrEmpty(FileName) Then
                Return
            End If
        End If
        SaveFile()
    End Sub

    Private Sub OnSaveAsClicked()
        ' The current name changes only once a new path is picked, so cancelling Save As keeps the
        ' previous file name.
        Dim fileName As String = GetSaveFileName()
        If String.IsNullOrEmpty(fileName) Then
            Return
        End If
        Me.FileName = fileName
        SaveFile()
    End Sub

    Private Sub OnExitClicked()
        ParentForm.Close()
    End Sub


    Private Sub OnCutClicked()
        Scintilla1.Clipboard.Cut()
    End Sub

    Private Sub OnCopyClicked()
        Scintilla1.Clipboard.Copy()
    End Sub

    Private Sub OnPasteClicked()
        Scintilla1.Clipboard.Paste()
    End Sub

    Private Sub OnDeleteClicked()
        Scintilla1.Selection.Clear()
    End Sub

    Private Sub OnSelectAllClicked()
        Scintilla1.Selection.SelectAll()
    End Sub

    Private Sub OnFindReplaceClicked()
        Scintilla1.FindReplace.ShowReplace()
    End Sub

    Private Sub OnChangeFontClicked()
        Using dialog As New FontDialog
            ' Apply pushes the chosen font into the editor while the dialog is still open; OK
            ' applies the final choice again afterwards.
            AddHandler dialog.Apply, Sub(sender As Object, e As EventArgs)
                                         ' Nasty hack for live font preview since it doesn't offer one
                                         Scintilla1.Font = dialog.Font
                                     End Sub
            dialog.Font = Scintilla1.Font
            dialog.ShowApply = True
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                Scintilla1.Font = dialog.Font
            End If
        End Using
    End Sub

    Private Sub OnWordWrapClicked()
        ' Any mode other than Word, such as character wrapping, switches to Word; only Word
        ' toggles back to None.
        If Scintilla1.LineWrapping.Mode <> ScintillaNET.LineWrappingMode.Word Then
            Scintilla1.LineWrapping.Mode = ScintillaNET.LineWrappingMode.Word
        Else
            Scintilla1.LineWrapping.Mode = ScintillaNET.LineWrappingMode.None
        End If
    End Sub

    Private Sub OnViewStatusBarClicked()
        StatusStrip1.Visible = Not StatusStrip1.Visible
    End Sub

    Private Sub OnPrintClicked()
        Scintilla1.Printing.Print()
    End Sub

    Private Sub OnPrintSetupClicked()
        Scintilla1.Printing.ShowPageSetupDialog(Me)
    End Sub

#End Region

    Public Sub LoadFile()
        ' Loads the file from disk
        If File.Exists(FileName) Then
            Using stream As FileStream = New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                ' The reader detects the encoding from a byte order mark and otherwise reads
                ' UTF-8, so files with a UTF-16 mark still load correctly.
                Using reader As New StreamReader(stream, True)
                    ResetEditorText()
                    AppendEditorText(reader.ReadToEnd())
                    ' Loading is done through editor calls that count as edits, so the flag is
                    ' cleared afterwards so a freshly opened file does not trigger a save prompt.
                    ResetEditorModified()
                End Using
            End Using
        End If
    End Sub

    Public Sub SaveFile()
        Try
            ' Runs before the stream opens, because FileMode.Create on an existing read-only or
            ' hidden file is refused with access denied.
            EnsureNotReadOnly(FileName)
            Using stream As FileStream = New FileStream(FileName, FileMode.Create, FileAccess.Write, FileShare.None)
                ' Writes UTF-8 without a byte order mark, which matches how files are read back.
                Using writer As New StreamWriter(stream, New UTF8Encoding(False))
                    writer.Write(GetEditorText())
                End Using
            End Using
            ' The modified flag is cleared only after a complete write; any exception skips this
            ' line, which lets callers detect a failed save by re-checking IsModified.
            ResetEditorModified()
            MessageBox.Show("File saved successfully.", "Editor", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As UnauthorizedAccessException
            MessageBox.Show("You do not have the necessary rights to save the file." & vbNewLine & _
                            FileName & vbNewLine & vbNewLine & _
                            "Please ensure you have the appropriate rights before saving.", _
                            "Save Error", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show("Trying to save the file." & Chr(13) & FileName & vbNewLine & vbNewLine & _
                            "The following error occurred:" & vbNewLine & _
                            "'" & ex.Message & "'" & vbNewLine & vbNewLine & _
                            "Please contact support@vendor.example if you need assistance.", _
                            "Save error", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Ensures the path specified is not read only.
    ''' </summary>
    ''' <param name="filePath">The path to the file to operate on.</param>
    ''' <remarks>Saving throws an Access Denied exception if the file is read-only.</remarks>
    Private Shared Sub EnsureNotReadOnly(ByVal filePath As String)
        ' A new file has no attributes to change; FileMode.Create will create it.
        If Not File.Exists(filePath) Then
            Return
        End If

        Dim attributes As FileAttributes = File.GetAttributes(filePath)

        ' Each flag is removed by masking it out, which keeps other attributes such as Archive
        ' unchanged; for ReadOnly|Archive the value written back is Archive alone.
        If (attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
            ' Make the file RW
            attributes = attributes And Not FileAttributes.ReadOnly
        End If

        If (attributes And FileAttributes.Hidden) = FileAttributes.Hidden Then
            attributes = attributes And Not FileAttributes.Hidden
        End If

        ' Written back even when nothing changed, which is harmless because the value is
        ' identical.
        File.SetAttributes(filePath, attributes)
    End Sub

    ''' <summary>
    ''' Callers treat Yes as "save, then continue", No as "discard" and Cancel as "abort the
    ''' command".
    ''' </summary>
    Public Function ConfirmSave() As DialogResult
        Return MessageBox.Show("Save changes to current document?", "Text Editor", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
    End Function

    Public Function GetSaveFileName() As String
        ' Save "File name" dialog
        Using dialog As New SaveFileDialog
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                Return dialog.FileName
            End If
        End Using
        ' An empty string means the user cancelled; callers test it with String.IsNullOrEmpty.
        Return String.Empty
    End Function

    Private Function IsModified() As Boolean
        Return Scintilla1.Modified
    End Function

    Private Sub ResetEditorText()
        Scintilla1.ResetText()
    End Sub

    Private Sub ResetEditorModified()
        Scintilla1.Modified = False
    End Sub

    ''' <summary>
    ''' Returned as Object; StreamWriter.Write(Object) writes its string form, which is the editor
    ''' text.
    ''' </summary>
    Private Function GetEditorText() As Object
        Return Scintilla1.Text
    End Function

    Private Sub SetEditorText(ByVal value As String)
        Scintilla1.Text = value
    End Sub

    Private Sub AppendEditorText(ByVal value As String)
        Scintilla1.AppendText(value)
    End Sub

    ''' <summary>
    ''' Shows the numbers exactly as the caller passes them in, with no conversion.
    ''' </summary>
    Private Sub ReportEditorCursorPosition(ByVal lineNo As Integer, ByVal colNo As Integer)
        CursorPositionStatusLabel.Text = String.Format("Line {0}, Column {1}", lineNo, colNo)
    End Sub

#Region "Menu Click Event Handlers"

    Private Sub NewToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NewToolStripMenuItem.Click
        OnNewClicked()
    End Sub

    Private Sub SaveToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveToolStripMenuItem.Click
        OnSaveClicked()
    End Sub


    Private Sub SaveAsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        OnSaveAsClicked()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExitToolStripMenuItem.Click
        OnExitClicked()
    End Sub

    Private Sub CutToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CutToolStripMenuItem.Click
        OnCutClicked()
    End Sub

    Private Sub CopyToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CopyToolStripMenuItem.Click
        OnCopyClicked()
    End Sub

    Private Sub PasteToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PasteToolStripMenuItem.Click
        OnPasteClicked()
    End Sub

    Private Sub DeleteToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DeleteToolStripMenuItem.Click
        OnDeleteClicked()
    End Sub

    Private Sub SelectAllToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SelectAllToolStripMenuItem.Click
        OnSelectAllClicked()
    End Sub

    Private Sub FindAndReplaceToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FindAndReplaceToolStripMenuItem.Click
        OnFindReplaceClicked()
    End Sub

    Private Sub Scintilla1_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)

        With CType(Scintilla1, ScintillaNET.INativeScintilla)
            ' Converts the raw caret position through the native interface into a line and column,
            ' measured as Scintilla reports them.
            ReportEditorCursorPosition(.LineFromPosition(.GetCurrentPos()), .GetColumn(.GetCurrentPos()))
        End With

    End Sub

    Private Sub PrintToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PrintToolStripMenuItem.Click
        OnPrintClicked()
    End Sub

    Private Sub PrintSetupToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PrintSetupToolStripMenuItem.Click
        OnPrintSetupClicked()
    End Sub

    ''' <summary>
    ''' Copy and Paste are public so a hosting form can reach the editor clipboard without the
    ''' control's own menus.
    ''' </summary>
    Public Sub Copy()
        OnCopyClicked()
    End Sub

    Public Sub Paste()
        OnPasteClicked()
    End Sub

#End Region

    ''' <summary>
    ''' Toolbar buttons route to the same handlers as the menu items, so both follow the same
    ''' save-prompt rules.
    ''' </summary>
    Private Sub NewToolStripButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NewToolstripButton.Click
        OnNewClicked()
    End Sub


    Private Sub SaveToolstripButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveToolstripButton.Click
        OnSaveClicked()
    End Sub
End Class
