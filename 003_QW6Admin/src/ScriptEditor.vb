''' <summary>
''' A Windows Forms editor control that shows one script at a time in a Scintilla text box and keeps
''' its text in sync with a ScriptViewModel. Every open or new path ends in OpenScript(filename).
''' That method checks rights with HasRightsToScript, asks ConfirmChanges about unsaved edits, has
''' the model load the file, then copies the model text into the editor through LoadScriptEditor.
''' Edits flow back through Scintilla1_TextChanged into ScriptModel.Script. Model PropertyChanged
''' notifications are turned into this control's ScriptChanged and FileNameChanged events. The
''' _LoadFlag and _ChangedFromEditor fields stop text from being copied back and forth endlessly
''' between the editor and the model.
''' </summary>
Public Class ScriptEditor

#Region "Private Variables"
   ''' <summary>
   ''' Sentinel file name given by NewScript; SaveScript(filename) treats it like an empty name and
   ''' routes to Save As.
   ''' </summary>
   Private Const UNTITLED_SCRIPT As String = "(untitled script)"
   ''' <summary>
   ''' Base folder script name; NewFolderScript appends "6" to get QWScript.QWX6, and
   ''' OpenFolderScript's filter adds a "?" wildcard for that last character.
   ''' </summary>
   Private Const FOLDER_SCRIPT_FILENAME As String = "QWScript.QWX"
   ''' <summary>
   ''' Opened from Config.SharedPath by OpenSumStatScript.
   ''' </summary>
   Private Const SUMSTAT_SCRIPT_FILENAME As String = "QWSUMSTAT.QWX6"

   Private _config As QWAppConfig60.SharedConfig

   Private _ScriptFile As String
   ''' <summary>
   ''' True only while LoadScriptEditor pushes model text into the editor, so the TextChanged it
   ''' triggers does not write the same text back into the model.
   ''' </summary>
   Private _LoadFlag As Boolean
   ''' <summary>
   ''' True for the duration of Scintilla1_TextChanged, so a Script notification raised by that
   ''' write-back only raises ScriptChanged and does not reset the editor text.
   ''' </summary>
   Private _ChangedFromEditor As Boolean
   Private _IsDirty As Boolean

   Private _ScriptModel As ScriptViewModel

   'Tracks line size of the left most margin
   Private _LastMeasureLines As Integer = -1

   Private _EditCurrentApplicationScriptOnly As Boolean

#End Region

#Region "Constructor"
   Public Sub New()

      ' This call is required by the designer.
      InitializeComponent()

   End Sub
#End Region

   Protected Overrides Sub OnLoad(e As EventArgs)
      MyBase.OnLoad(e)
      ToolStrip1.UseCustomToolstripRenderer()
   End Sub

#Region "Properties"
   ''' <summary>
   ''' Creates the shared config once, but calls Load on every read, so each access re-reads the
   ''' stored configuration before returning it.
   ''' </summary>
   Private ReadOnly Property Config As QWAppConfig60.SharedConfig
      Get
         If _config Is Nothing Then
            _config = New QWAppConfig60.SharedConfig With {
               .ProductName = "QW6"
            }
         End If
         _config.Load()
         Return _config
      End Get
   End Property

   ''' <summary>
   ''' The getter creates a default model on first use if none was assigned.
   ''' </summary>
   Public Property ScriptModel As ScriptViewModel
      Get
         If _ScriptModel Is Nothing Then
            _ScriptModel = New ScriptViewModel()
         End If
         Return _ScriptModel
      End Get
      Set
         ' Unhooks the old model first so a replaced model can no longer push text into this
         ' editor.
         If _ScriptModel IsNot Nothing Then
            RemoveHandler _ScriptModel.PropertyChanged, AddressOf ScriptModelPropertyChanged
         End If

         _ScriptModel = Value

         If _ScriptModel IsNot Nothing Then
            AddHandler _ScriptModel.PropertyChanged, AddressOf ScriptModelPropertyChanged
         End If

      End Set
   End Property

   Public Property EditCurrentApplicationScriptOnly As Boolean
      Get
         Return _EditCurrentApplicationScriptOnly
      End Get
      Set(ByVal value As Boolean)
         _EditCurrentApplicationScriptOnly = value
      End Set
   End Property

#End Region

#Region " Exposed Methods "

   ''' <summary>
   ''' Cuts out currently selected text.
   ''' </summary>
   Public Sub Cut()
      If Me.Scintilla1.Clipboard.CanCut Then
         Me.Scintilla1.Clipboard.Cut()
      End If
   End Sub

   ''' <summary>
   ''' Copies currently selected text.
   ''' </summary>
   Public Sub Copy()
      If Me.Scintilla1.Clipboard.CanCopy Then
         Me.Scintilla1.Clipboard.Copy()
      End If
   End Sub

   ''' <summary>
   ''' Pastes text from clipboard to the current insertion point.
   ''' </summary>
   Public Sub Paste()
      If Me.Scintilla1.Clipboard.CanPaste Then
         Me.Scintilla1.Clipboard.Paste()
      End If
   End Sub

   ''' <summary>
   ''' Finds
   ''' </summary>
   Public Sub Find()
      Me.Scintilla1.FindReplace.ShowFind()
   End Sub

   ''' <summary>
   ''' Replaces
   ''' </summary>
   Public Sub Replace()
      Me.Scintilla1.FindReplace.ShowReplace()
   End Sub

   Public Sub ZoomIn()
      Me.Scintilla1.ZoomIn()
   End Sub

   Public Sub ZoomOut()
      Me.Scintilla1.ZoomOut()
   End Sub


   Public Sub LineComment()
      Scintilla1.Lexing.LineComment()
   End Sub

   Public Sub LineUncomment()
      Scintilla1.Lexing.LineUncomment()
   End Sub

   Public Sub ToggleComment()
      Scintilla1.Lexing.ToggleLineComment()
   End Sub

#End Region

   ''' <summary>
   ''' Rule: files named QWScript or QWSumStat (any extension), and any file whose extension does
   ''' not start with ".QWX", need configuration manager rights. Other .QWX files need application
   ''' admin rights. Example: Line1.QWX6 has base name Line1 and extension .QWX6, so the else branch
   ''' checks app admin rights. test.vbs fails the extension test, so configuration manager rights
   ''' are checked.
   ''' </summary>
   Private Function HasRightsToScript(filename As String)
      Dim allow As Boolean = True
      Dim justfilename As String = System.IO.Path.GetFileNameWithoutExtension(filename)
      Dim extension As String = System.IO.Path.GetExtension(filename)

      ' The StartsWith here uses the default case-sensitive comparison, so an extension such as
      ' ".qwx6" takes this branch. The name comparisons are upper-cased and ignore case.
      If justfilename.ToUpper() = "QWSCRIPT" OrElse justfilename.ToUpper() = "QWSUMSTAT" OrElse Not extension.StartsWith(".QWX") Then         ' Only admins can manage these scripts
         If Not AdminViewModel.Instance.CheckConfigurationManagerRights() Then
            allow = False
         End If
      Else
         ' else Check App Rights
         If extension.StartsWith(".QWX", StringComparison.InvariantCultureIgnoreCase) AndAlso Not AdminViewModel.Instance.CheckAppAdminRights() Then
            allow = False
         End If
      End If

      Return allow
   End Function


   Public Sub OpenGlobalScript()
      If Not AdminViewModel.Instance.CheckConfigurationManagerRights() Then
         MessageBox.Show("You do not have appropriate rights to manage the global script.", "QW6 Application Script", MessageBoxButtons.OK, MessageBoxIcon.Error)
         Exit Sub
      End If
      ' The global script path comes from configuration; OpenScript checks rights again through
      ' HasRightsToScript.
      OpenScript(Config.GlobalScript)
   End Sub

   Public Sub OpenSumStatScript()
      If Not AdminViewModel.Instance.CheckConfigurationManagerRights() Then
         MessageBox.Show("You do not have appropriate rights to manage the sumstat script.", "QW6 Application Script", MessageBoxButtons.OK, MessageBoxIcon.Error)
         Exit Sub
      End If

      Dim filename = System.IO.Path.Combine(Config.SharedPath, SUMSTAT_SCRIPT_FILENAME)
      OpenScript(filename)
   End Sub

   Public Sub OpenScript()
      ' Confirming before the dialog lets Cancel stop the action before the user browses;
      ' OpenScript(filename) runs its own check afterwards.
      If Not ConfirmChanges() Then
         Return
      End If

      Using openDlg As New OpenFileDialog

         'Default to last folder
         If AdminViewModel.Instance.CurrentApplication IsNot Nothing Then
            openDlg.InitialDirectory = AdminViewModel.Instance.CurrentApplication.FilePath
         Else
            openDlg.InitialDirectory = Config.DefaultDataPath
         End If

         ' Only .vbs files are offered, and HasRightsToScript requires configuration manager
         ' rights for them since they are not .QWX files.
         openDlg.Filter = "Visual Basic Script|*.vbs"
         openDlg.DefaultExt = ".vbs"

         If openDlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            OpenScript(openDlg.FileName)
         End If
      End Using

   End Sub

   ''' <summary>
   ''' Maps a chosen application file to its script file next to it, preferring the newer extension.
   ''' </summary>
   Public Sub OpenApplicationScript()

      If Not AdminViewModel.Instance.CheckAppAdminRights() Then
         MessageBox.Show("You do not have appropriate rights to manage application scripts.", "QW6 Application Script", MessageBoxButtons.OK, MessageBoxIcon.Error)
         Exit Sub
      End If
      If Not ConfirmChanges() Then
         Return
      End If

      Dim folder As String
      If AdminViewModel.Instance.CurrentApplication IsNot Nothing Then
         folder = AdminViewModel.Instance.CurrentApplication.FilePath
      Else
         folder = Config.DefaultDataPath
      End If

      Dim appfilename = Utils.GetOpenFileName(AdminViewModel.Instance.MainForm, folder, False)

      If String.IsNullOrWhiteSpace(appfilename) Then
         Return
      End If

      Dim version As String = ""
      ' For an application file Line1 with any extension, Line1.QWX6 is used when it exists;
      ' otherwise Line1.QWX is used, even if that file is missing too.
      If IO.File.Exists(IO.Path.ChangeExtension(appfilename, ".QWX6")) Then
         version = "6"
      End If
      Dim filename = IO.Path.ChangeExtension(appfilename, ".QWX" & version)

      ' A missing script file is still passed to OpenScript; the user is only told that a new
      ' script will be opened.
      If Not IO.File.Exists(filename) Then
         MessageBox.Show("No script file exists for selected application. A new application script will be opened in the script editor.", "QW6 Application Script", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
      OpenScript(filename)
   End Sub

   Public Sub OpenFolderScript()
      If Not AdminViewModel.Instance.CheckConfigurationManagerRights() Then
         MessageBox.Show("You do not have appropriate rights to manage folder scripts.", "QW6 Folder Script", MessageBoxButtons.OK, MessageBoxIcon.Error)
         Exit Sub
      End If
      If Not ConfirmChanges() Then
         Return
      End If

      Using openDlg As New OpenFileDialog

         'Default to last folder
         If AdminViewModel.Instance.CurrentApplication IsNot Nothing Then
            openDlg.InitialDirectory = AdminViewModel.Instance.CurrentApplication.FilePath
         Else
            openDlg.InitialDirectory = Config.DefaultDataPath
         End If

         openDlg.Title = "Select a Quality Windows application..."
         ' The "?" wildcard matches one character after "QWScript.QWX", so the dialog lists
         ' QWScript.QWX6 files.
         openDlg.Filter = String.Format("Quality Window Folder Script Files| {0}?", FOLDER_SCRIPT_FILENAME)
         openDlg.DefaultExt = ".QWX6"

         If openDlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            OpenScript(openDlg.FileName)
         End If
      End Using
   End Sub

   ''' <summary>
   ''' The central load path. The model is given the path first and then asked to load it, and only
   ''' afterwards is the editor refreshed from the model.
   ''' </summary>
   Public Sub OpenScript(filename As String)
      If Not HasRightsToScript(filename) Then
         MessageBox.Show(String.Format("You do not have appropriate rights to manage script {0}.", filename), "QW6 Script", MessageBoxButtons.OK, MessageBoxIcon.Error)
         Exit Sub
      End If

      If Not ConfirmChanges() Then
         Return
      End If

      ScriptModel.FileName = filename
      ScriptModel.LoadScript()
      LoadScriptEditor()
   End Sub

   ''' <summary>
   ''' The target is always &lt;chosen folder&gt;\QWScript.QWX6. If that file already exists it is
   ''' opened rather than replaced, and the user is told so.
   ''' </summary>
   Public Sub NewFolderScript()

      If Not AdminViewModel.Instance.CheckConfigurationManagerRights() Then
         MessageBox.Show("You do not have appropriate rights to manage folder scripts.", "QW6 Application Script", MessageBoxButtons.OK, MessageBoxIcon.Error)
         Exit Sub
      End If

      If Not ConfirmChanges() Then
         Return
      End If

      Using fd As New FolderBrowserDialog
         'Default to last folder
         If AdminViewModel.Instance.CurrentApplication IsNot Nothing Then
            fd.SelectedPath = AdminViewModel.Instance.CurrentApplication.FilePath
         Else
            fd.SelectedPath = Config.DefaultDataPath
         End If

         If fd.ShowDialog(Me) = DialogResult.OK Then
            If System.IO.File.Exists(System.IO.Path.Combine(fd.SelectedPath, String.Format("{0}6", FOLDER_SCRIPT_FILENAME))) Then
               MessageBox.Show("Script file already exists for the selected folder. The file will be opened in the script editor.", "QW6 Folder Script", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            OpenScript(System.IO.Path.Combine(fd.SelectedPath, String.Format("{0}6", FOLDER_SCRIPT_FILENAME)))
         End If
      End Using

   End Sub

   ''' <summary>
   ''' Works out the same file name as OpenApplicationScript and differs only in which
   ''' existing/missing case gets a message.
   ''' </summary>
   Public Sub NewApplicationScript()

      If Not AdminViewModel.Instance.CheckAppAdminRights() Then
         MessageBox.Show("You do not have appropriate rights to manage application scripts.", "QW6 Application Script", MessageBoxButtons.OK, MessageBoxIcon.Error)
         Exit Sub
      End If
      If Not ConfirmChanges() Then
         Return
      End If


      Dim folder As String
      If AdminViewModel.Instance.CurrentApplication IsNot Nothing Then
         folder = AdminViewModel.Instance.CurrentApplication.FilePath
      Else
         folder = Config.DefaultDataPath
      End If

      Dim appfilename = Utils.GetOpenFileName(AdminViewModel.Instance.MainForm, folder, False)

      If String.IsNullOrWhiteSpace(appfilename) Then
         Return
      End If

      Dim version As String = ""
      If IO.File.Exists(IO.Path.ChangeExtension(appfilename, ".QWX6")) Then
         version = "6"
      End If
      Dim filename = IO.Path.ChangeExtension(appfilename, ".QWX" & version)

      If System.IO.File.Exists(filename) Then
         MessageBox.Show("Script file already exists for the selected application. The file will be opened in the script editor.", "QW6 Application Script", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
      OpenScript(filename)

   End Sub

   Public Sub NewScript()
      If Not ConfirmChanges() Then
         Return
      End If

      ' The sentinel name makes the first Save fall through to Save As.
      ScriptModel.FileName = UNTITLED_SCRIPT
      ScriptModel.LoadScript()
      LoadScriptEditor()
   End Sub

   Public Sub SaveScript()
      SaveScript(ScriptModel.FileName)
   End Sub

   ''' <summary>
   ''' The chosen name goes through SaveScript(filename), so rights are checked again. A .vbs target
   ''' needs configuration manager rights.
   ''' </summary>
   Public Sub SaveScriptAs()
      Using fd As New SaveFileDialog
         'Default to last folder
         If AdminViewModel.Instance.CurrentApplication IsNot Nothing Then
            fd.InitialDirectory = AdminViewModel.Instance.CurrentApplication.FilePath
         Else
            fd.InitialDirectory = Config.DefaultDataPath
         End If
         fd.Filter = "Visual Basic Script Files | *.vbs"
         fd.DefaultExt = ".vbs"
         fd.OverwritePrompt = True

         If fd.ShowDialog(Me) = DialogResult.OK Then
            SaveScript(fd.FileName)
         End If
      End Using
   End Sub

   ''' <summary>
   ''' Editor text is copied into the model and committed with AcceptChanges. If the rights check
   ''' fails, nothing is written to the model and it stays changed.
   ''' </summary>
   Public Sub SaveScript(filename As String)
      If String.IsNullOrEmpty(filename) OrElse filename = UNTITLED_SCRIPT Then
         SaveScriptAs()
         Exit Sub
      End If

      If Not HasRightsToScript(filename) Then
         MessageBox.Show(String.Format("You do not have appropriate rights to manage script {0}.", filename), "QW6 Script", MessageBoxButtons.OK, MessageBoxIcon.Error)
         Exit Sub
      End If

      ScriptModel.FileName = filename
      ScriptModel.Script = Scintilla1.Text
      ScriptModel.AcceptChanges()
   End Sub

   Public Sub Undo()
      Me.Scintilla1.UndoRedo.Undo()
   End Sub

   Public Sub Redo()
      Me.Scintilla1.UndoRedo.Redo()
   End Sub

   ''' <summary>
   ''' Returns True when the caller may replace the current script. Yes saves and returns True only
   ''' if the save cleared IsChanged, so a cancelled Save As or a denied save gives False. No
   ''' discards the edits through RejectChanges. Cancel, or closing the box, gives False.
   ''' </summary>
   Public Function ConfirmChanges() As Boolean
      If ScriptModel.IsChanged Then
         Dim result As DialogResult = MessageBox.Show("Save changes to current script?", "Script Editor", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
         If result = Windows.Forms.DialogResult.Yes Then
            SaveScript()
            Return Not (ScriptModel.IsChanged)
         ElseIf result = Windows.Forms.DialogResult.No Then
            ScriptModel.RejectChanges()
            Return True
         Else
            Return False
         End If
      End If
      Return True

   End Function

   ''' <summary>
   ''' Setting Text fires Scintilla1_TextChanged. With _LoadFlag set, that handler skips the model
   ''' write-back and the undo/redo button update but still resizes the line-number margin.
   ''' </summary>
   Public Sub LoadScriptEditor()
      _LoadFlag = True
      Me.Scintilla1.SuspendLayout()
      Me.Scintilla1.Text = ScriptModel.Script
      Me.Scintilla1.ResumeLayout()
      _LoadFlag = False
   End Sub

   ''' <summary>
   ''' PropertyName is upper-cased, so notification names are matched without regard to case.
   ''' </summary>
   Private Sub ScriptModelPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
      Select Case e.PropertyName.ToUpper()
         Case "SCRIPT"
            ' If the change came from the editor, only ScriptChanged is raised. Otherwise the
            ' editor is overwritten only when its text differs, which keeps the editor and model
            ' from feeding each other the same text forever.
            If _ChangedFromEditor OrElse Scintilla1.Text <> ScriptModel.Script Then
               Try
                  If Not _ChangedFromEditor Then
                     ' Setting Text here re-enters Scintilla1_TextChanged, which writes the same
                     ' text back into the model.
                     Scintilla1.Text = ScriptModel.Script
                  End If
                  OnScriptChanged()
               Catch ex As Exception

               End Try
            End If
         Case "FILENAME"
            OnFileNameChanged()
      End Select

   End Sub

#Region "ToolStrip Events"
   Private Sub SaveToolStripButton_Click(sender As System.Object, e As System.EventArgs) Handles SaveToolStripButton.Click
      SaveScript()
   End Sub

   Private Sub CutToolStripButton_Click(sender As System.Object, e As System.EventArgs) Handles CutToolStripButton.Click
      Cut()
   End Sub

   Private Sub CopyToolStripButton_Click(sender As System.Object, e As System.EventArgs) Handles CopyToolStripButton.Click
      Copy()
   End Sub

   Private Sub PasteToolStripButton_Click(sender As System.Object, e As System.EventArgs) Handles PasteToolStripButton.Click
      Paste()
   End Sub

   Private Sub ToolStripButton3_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton3.Click
      Find()
   End Sub

   Private Sub ReplaceToolStripButton_Click(sender As System.Object, e As System.EventArgs) Handles ReplaceToolStripButton.Click
      Replace()
   End Sub

   Private Sub UndoToolStripButton_Click(sender As System.Object, e As System.EventArgs) Handles UndoToolStripButton.Click
      Undo()
   End Sub

   Private Sub RedoToolStripButton_Click(sender As System.Object, e As System.EventArgs) Handles RedoToolStripButton.Click
      Redo()
   End Sub

   Private Sub ToolStripButton1_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton1.Click
      LineComment()
   End Sub

   Private Sub ToolStripButton2_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton2.Click
      LineUncomment()
   End Sub

   Private Sub Scintilla1_TextChanged(sender As System.Object, e As System.EventArgs) Handles Scintilla1.TextChanged
      Try
         ' Set before the model write so the PropertyChanged it raises sees the change as coming
         ' from the editor.
         _ChangedFromEditor = True
         If Not _LoadFlag Then
            ScriptModel.Script = Scintilla1.Text
            ' Undo/redo button states are refreshed after each user edit, but not after a load.
            Me.UndoToolStripButton.Enabled = Scintilla1.UndoRedo.CanUndo
            Me.RedoToolStripButton.Enabled = Scintilla1.UndoRedo.CanRedo
         End If

         'Set margin 0 width to the total lines
         Dim curlines As Integer = Scintilla1.Lines.Count
         If curlines <> _LastMeasureLines Then
            _LastMeasureLines = curlines


            Dim width As Integer = TextRenderer.MeasureText("#" & _LastMeasureLines.ToString(), Scintilla1.Styles(ScintillaNET.StylesCommon.LineNumber).Font).Width
            If width < 20 Then
               width = 20
            End If

            Scintilla1.Margins(0).Width = width
         End If

      Finally
         ' Reset in Finally so a failed model update cannot leave later model notifications
         ' treated as editor changes.
         _ChangedFromEditor = False
      End Try
   End Sub

   Public Event FileNameChanged(sender As Object, e As EventArgs)
   Public Event ScriptChanged(sender As Object, e As EventArgs)
   ''' <summary>
   ''' Raised from ScriptModelPropertyChanged when the model's FileName changes.
   ''' </summary>
   Protected Sub OnFileNameChanged()
      RaiseEvent FileNameChanged(Me, EventArgs.Empty)
   End Sub

   ''' <summary>
   ''' Raised for every model Script change, whether it came from the editor or the model.
   ''' </summary>
   Protected Sub OnScriptChanged()
      RaiseEvent ScriptChanged(Me, EventArgs.Empty)
   End Sub
#End Region

End Class
