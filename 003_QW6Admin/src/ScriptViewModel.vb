' Edits one script file as a single text value. LoadScript reads the file and, if it holds
' references that need updating, asks the user whether to rewrite them and save at once.
' AcceptChanges writes a header line plus the text and then reloads, so after a save Script
' matches the disk. RejectChanges simply reloads. GetScriptType only names the kind of script in
' the update prompt.
Imports System.IO
Imports System.Windows.Forms
Imports Lorvilor.QualityWindow.Models
Public Class ScriptViewModel
    Inherits BaseViewModel

    Private _Script As String = ""
    Private _FileName As String = ""
    Private _ScriptReferencesUpdated As Boolean

    Public Sub New()
        SetOld()
    End Sub

    Public Property FileName As String
        Get
            Return _FileName
        End Get
        Set(value As String)
            If _FileName <> value Then
                OnPropertyChanging("FileName")
                _FileName = value
                OnPropertyChanged("FileName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The order of checks matters. A QWSUMSTAT file is SumStat even if it is the global script,
    ''' and the global script is matched before the QWSCRIPT rule. For example, "C:\A\QWSCRIPT.QWX1"
    ''' is Folder unless it is the global script's path. The ? in each pattern matches any one
    ''' character.
    ''' </summary>
    Private Function GetScriptType() As String
        Dim fName = _FileName.ToUpper()
        If fName Like "*\QWSUMSTAT.QWX?" Then
            Return "SumStat"
        ElseIf _FileName.Equals(AdminViewModel.Instance.GlobalScript.FileName, StringComparison.InvariantCultureIgnoreCase) Then
            Return "Global"
        ElseIf fName Like "*\QWSCRIPT.QWX?" Then
            Return "Folder"
        ElseIf fName Like "*\*.QWX?" Then
            Return "Application"
        End If
        Return "External"
    End Function

    ''' <summary>
    ''' A missing file gives an empty script rather than an error. The reading stream allows other
    ''' readers.
    ''' </summary>
    Public Sub LoadScript()
        ScriptReferencesUpdated = False
        If File.Exists(_FileName) Then
            Dim OldScript As String
            Using fs = New FileStream(_FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                Using r = New StreamReader(fs, True)
                    OldScript = r.ReadToEnd()
                End Using
            End Using
            ' Check for global script changes
            If ModelUtils.HasScriptReferencesToUpdate(OldScript) Then
                If MessageBox.Show(
                    String.Format(My.Resources.labels.AutomaticScriptUpdateDialogMessage, GetScriptType), My.Resources.labels.AutomaticScriptUpdateDialogTitle,
                    MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                    ' Falls back to the Windows login name when there is no current user or it has
                    ' no full name.
                    Dim userName As String = If(AdminViewModel.Instance.CurrentUser?.FullName, Environment.UserName)
                    Script = ModelUtils.UpdateScriptReferences(OldScript, userName)
                    ' Saving right away writes the updated references to disk.
                    AcceptChanges()
                    ' Set after AcceptChanges because its nested LoadScript resets this flag to
                    ' False.
                    ScriptReferencesUpdated = True
                Else
                    Script = OldScript
                End If
            Else
                Script = OldScript
            End If
        Else
            Script = String.Empty
        End If
        ' Whatever was loaded becomes the unchanged baseline.
        SetOld()
    End Sub

    Public Property ScriptReferencesUpdated As Boolean
        Get
            Return _ScriptReferencesUpdated
        End Get
        Set(value As Boolean)
            _ScriptReferencesUpdated = value
        End Set
    End Property

    Public Property Script As String
        Get
            Return _Script
        End Get
        Set(value As String)
            If _Script <> value Then
                _Script = value
                OnPropertyChanged("Script")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Overwrites an existing file in place and creates it otherwise. The header line is read back
    ''' by LoadScript as part of Script, so each save puts a new header above earlier ones. The
    ''' ASCII encoder writes any non-ASCII character as '?'.
    ''' </summary>
    Public Overrides Sub AcceptChanges()
        Try
            Dim userName As String = If(AdminViewModel.Instance.CurrentUser?.FullName, Environment.UserName)
            Dim fileMode As FileMode = If(File.Exists(_FileName), FileMode.Truncate, FileMode.CreateNew)
            Using fs = New FileStream(_FileName, fileMode, FileAccess.Write, FileShare.None)
                Using w = New StreamWriter(fs, System.Text.Encoding.ASCII)
                    w.WriteLine($"' [{DateTime.Now}] - Modified by {userName} On machine {Environment.MachineName}")
                    w.Write(_Script)
                End Using
            End Using
            SetOld()
            Me.LoadScript()
        Catch ex As UnauthorizedAccessException
            ' Only access errors are caught here. SetOld and the reload are skipped in that case,
            ' so the script still counts as changed.
            MessageBox.Show(
                $"You do not have access to write to {_FileName}. Please ensure you have the appropriate rights before attempting to save the file. You can try and start the Admin software as an administrator.",
                "QW6 Script Editor", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Overrides Sub RejectChanges()
        Me.LoadScript()
        SetOld()
    End Sub

    ''' <summary>
    ''' Gives empty bodies for each QW_ event function, for the editor's autocomplete list.
    ''' </summary>
    Public Shared Function GetAutoCompleteMethods() As List(Of String)
        ' Do not change this to Environment.NewLine. The scintilla control does not handle it correctly.
        Dim cr = vbCrLf
        Return New List(Of String)(New String() {
            $"Function QW_Initialize(action){cr}{cr}End Function",
            $"Function QW_BeforeDisplay(action){cr}{cr}End Function",
            $"Function QW_AfterDisplay(action){cr}{cr}End Function",
            $"Function QW_DuringUpdate(action){cr}{cr}End Function",
            $"Function QW_AfterUpdate(action){cr}{cr}End Function"
        })
    End Function

End Class
