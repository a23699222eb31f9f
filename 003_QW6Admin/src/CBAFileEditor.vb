''' <summary>
''' A rich-text editor for CBA files. Toolbar buttons open a file, start a new document, cut, copy
''' and paste, and switch bold, italic, underline and bullets on the current selection. FileName
''' holds the current document's path; an empty value means it has not been named yet. Open and New
''' both offer to save a modified document, and they ask for a name through the save dialog only
''' when FileName is empty. Both dialog helpers return an empty string on cancel, which their
''' callers treat as a signal to stop, and every save writes RTF.
''' </summary>
Public Class CBAFileEditor

  ''' <summary>
  ''' Nothing and "" are treated alike, because every check uses String.IsNullOrEmpty.
  ''' </summary>
  Private mFileName As String

  Public Property FileName() As String
    Get
      Return mFileName
    End Get
    Set(ByVal value As String)
      mFileName = value
    End Set
  End Property

  Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
    MyBase.OnLoad(e)
  End Sub

  Private Sub OpenToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripButton.Click
    If RichTextBox1.Modified Then
      ' Cancel stops the whole open. No falls through without saving, so the unsaved changes are
      ' lost when the new file loads.
      Select Case MessageBox.Show("Save changes to current document?", "CBA File Editor", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
        Case DialogResult.Cancel
          Return
        Case DialogResult.Yes
          ' As New does: a cancelled name keeps the document and opens nothing.
          If String.IsNullOrEmpty(FileName) Then
            FileName = GetSaveFileName()
          End If
          If String.IsNullOrEmpty(FileName) Then
            Return
          End If
          RichTextBox1.SaveFile(FileName, RichTextBoxStreamType.RichText)
      End Select
    End If
    FileName = GetOpenFileName()
    If Not String.IsNullOrEmpty(FileName) Then
      ' The one-argument LoadFile reads RTF, which is the format the RichText saves in this class
      ' write.
      RichTextBox1.LoadFile(FileName)
    End If
  End Sub

  Private Sub NewToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewToolStripButton.Click
    If RichTextBox1.Modified Then
      ' A file name is asked for only when none is set yet. It is forgotten after Clear, so the
      ' next document is given its own name.
      If String.IsNullOrEmpty(FileName) Then
        FileName = GetSaveFileName()
      End If
      ' If the dialog is cancelled, the document is kept with its unsaved changes.
      If String.IsNullOrEmpty(FileName) Then
        Return
      End If
      RichTextBox1.SaveFile(FileName, RichTextBoxStreamType.RichText)
    End If
    RichTextBox1.Clear()
    FileName = ""
  End Sub

  ''' <summary>
  ''' Returns the chosen path, or String.Empty if the dialog is cancelled. Using disposes the dialog
  ''' on both paths, including the early Return.
  ''' </summary>
  Private Function GetOpenFileName() As String
    Using dlg As New OpenFileDialog()
      dlg.Filter = "CBA Files (*.CBA)|*.CBA"
      If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        Return dlg.FileName
      End If
    End Using
    Return String.Empty
  End Function

  ''' <summary>
  ''' Works like GetOpenFileName but uses a save dialog, so the user can name a file that does not
  ''' exist yet.
  ''' </summary>
  Private Function GetSaveFileName() As String
    Using dlg As New SaveFileDialog()
      dlg.Filter = "CBA Files (*.CBA)|*.CBA"
      If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        Return dlg.FileName
      End If
    End Using
    Return String.Empty
  End Function

  Private Sub CutToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CutToolStripButton.Click
    RichTextBox1.Cut()
  End Sub

  Private Sub CopyToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToolStripButton.Click
    RichTextBox1.Copy()
  End Sub

  Private Sub PasteToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasteToolStripButton.Click
    RichTextBox1.Paste()
  End Sub

  Private Sub BoldToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BoldToolStripButton.Click
    ' CheckOnClick flips Checked before Click is raised, so Checked already holds the new state
    ' the selection should take.
    ' A selection of mixed fonts has no SelectionFont, so it is left as it is.
    If RichTextBox1.SelectionFont Is Nothing Then Return
    Dim fs As FontStyle = RichTextBox1.SelectionFont.Style

    If CType(sender, ToolStripButton).Checked Then
      ' The styles are bit flags, so only the bold bit changes. For example, Italic (2) Or Bold
      ' (1) gives 3, and 3 And Not Bold gives 2 again, which keeps italic.
      fs = fs Or FontStyle.Bold
    Else
      fs = fs And Not FontStyle.Bold
    End If
    ' The new Font keeps the family and size of the selection's font and changes only its style.
    RichTextBox1.SelectionFont = New Font(RichTextBox1.SelectionFont, fs)
  End Sub

  Private Sub ItalicToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ItalicToolStripButton.Click
    If RichTextBox1.SelectionFont Is Nothing Then Return
    Dim fs As FontStyle = RichTextBox1.SelectionFont.Style

    If CType(sender, ToolStripButton).Checked Then
      fs = fs Or FontStyle.Italic
    Else
      fs = fs And Not FontStyle.Italic
    End If
    RichTextBox1.SelectionFont = New Font(RichTextBox1.SelectionFont, fs)
  End Sub

  Private Sub UnderlineToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnderlineToolStripButton.Click
    If RichTextBox1.SelectionFont Is Nothing Then Return
    Dim fs As FontStyle = RichTextBox1.SelectionFont.Style

    If CType(sender, ToolStripButton).Checked Then
      fs = fs Or FontStyle.Underline
    Else
      fs = fs And Not FontStyle.Underline
    End If
    RichTextBox1.SelectionFont = New Font(RichTextBox1.SelectionFont, fs)
  End Sub

  Private Sub BulletListToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BulletListToolStripButton.Click
    ' Checked already holds the toggled state, and it is applied to the paragraphs in the
    ' selection.
    RichTextBox1.SelectionBullet = CType(sender, ToolStripButton).Checked
  End Sub

End Class
