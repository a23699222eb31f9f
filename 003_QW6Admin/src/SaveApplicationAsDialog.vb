' Collects a destination path and title for saving a copy of the current application, or for
' moving it, plus which parts (data, logs, script, views) to include. The constructor fixes the
' mode, and OnLoad fills the source path and title from AdminViewModel.Instance.CurrentApplication
' and picks the matching layout. Each change to the destination text re-checks the .QWT extension,
' compares the path with the source, and asks SaveApplicationAsFileOverrideDialog about conflicts,
' enabling Save only when the first two checks pass. The Save click validates again and closes
' with OK, and the read-only properties expose the chosen values.
Imports System.IO
Imports Lorvilor.QualityWindow.Models
Imports QW.Logging

''' <summary>
''' Dialog that lets the user save a copy of the current application to a new file, or move it there.
''' </summary>
Public Class SaveApplicationAsDialog
    Private ReadOnly _Logger As New QWLogger(GetType(SaveApplicationAsDialog))
    ''' <summary>
    ''' Set only in the constructor and read in OnLoad. In move mode the options panel is hidden, so
    ''' SaveData, SaveLogs, SaveScript and SaveViews keep the True values OnLoad gives them.
    ''' </summary>
    Private _MoveMode As Boolean
    ''' <summary>
    ''' Creates a new <see cref="SaveApplicationAsDialog"/> instance.
    ''' </summary>
    Public Sub New(ByVal moveMode As Boolean)
        InitializeComponent()
        _MoveMode = moveMode


    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        SourceFileNameTextBox.Text = AdminViewModel.Instance.CurrentApplication.FileName
        DestinationTitleTextBox.Text = AdminViewModel.Instance.CurrentApplication.Title
        SaveDataCheckBox.Checked = True
        SaveLogsCheckBox.Checked = True
        SaveScriptCheckBox.Checked = True
        SaveViewsCheckBox.Checked = True
        WarningLabel.Text = My.Resources.labels.SaveAsWarning
        WarningPanel.Visible = False
        MovePicture.Visible = False
        SaveAsPicture.Visible = False
        ' Save starts disabled and is enabled only by DestinationFileTextBox_TextChanged once a
        ' valid .QWT path differs from the source.
        SaveButton.Enabled = False
        If _MoveMode Then
            OptionsPanel.Visible = False
            DialogTitleLabel.Text = My.Resources.labels.MoveDialogHeader
            Me.Text = My.Resources.labels.MoveDialogTitle
            SaveButton.Text = My.Resources.labels.MoveButtonText
            MovePicture.Visible = True
        Else
            OptionsPanel.Visible = True
            DialogTitleLabel.Text = My.Resources.labels.SaveAsDialogHeader
            Me.Text = My.Resources.labels.SaveAsDialogTitle
            SaveButton.Text = My.Resources.labels.SaveAsButtonText
            SaveAsPicture.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Checks run in order: empty, then Utils.IsValidPath, then equality with the source. The first
    ''' failure shows a message, refocuses the destination box and returns with the dialog still
    ''' open. The extension is not checked here; the TextChanged handler gates it through the Save
    ''' button's enabled state.
    ''' </summary>
    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles SaveButton.Click
        Dim destinationFilePath = DestinationFileTextBox.Text
        Dim sourceFilePath = SourceFileNameTextBox.Text
        If String.IsNullOrEmpty(destinationFilePath) Then
            MessageBox.Show("New Application file name is required.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            DestinationFileTextBox.Focus()
            Return
        End If
        If Not Utils.IsValidPath(destinationFilePath) Then
            MessageBox.Show("The specified destination file is not valid.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            DestinationFileTextBox.Focus()
            Return
        End If
        ' The comparison is on text and ignores case, so "C:\A.qwt" and "c:\a.QWT" count as the
        ' same file.
        If sourceFilePath.Equals(destinationFilePath, StringComparison.InvariantCultureIgnoreCase) Then
            MessageBox.Show("The specified destination file is the same as the source. They should be different.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            DestinationFileTextBox.Focus()
            Return
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub BrowseDestinationButton_Click(sender As Object, e As EventArgs) Handles BrowseDestinationButton.Click
        Dim currentApplicationModel = AdminViewModel.Instance.CurrentApplication.GetModel()
        ' An empty destination gives no starting folder. Otherwise the folder comes from the text
        ' already typed.
        Dim initialDirectory = If(String.IsNullOrEmpty(DestinationFileTextBox.Text), "", ModelUtils.GetDirectoryNameOrRoot(DestinationFileTextBox.Text))

        ' The suggested name is the current application's file name without its extension. An
        ' empty result leaves the destination box unchanged.
        Dim filePath = Utils.GetSaveFileName(Me, "Save Application", Path.GetFileNameWithoutExtension(currentApplicationModel.FileName), initialDirectory).Trim()
        If Not String.IsNullOrEmpty(filePath) Then
            Dim extension = Path.GetExtension(filePath)
            ' Normalises the extension: "x" and "x.qwt6" become "x.QWT", "x.txt" becomes
            ' "x.txt.QWT", and "x.qwt" is kept as typed.
            If Not extension.Equals(".QWT", StringComparison.InvariantCultureIgnoreCase) Then
                If (String.IsNullOrWhiteSpace(extension)) OrElse extension.Equals(".QWT6", StringComparison.InvariantCultureIgnoreCase) Then
                    filePath = Path.ChangeExtension(filePath, ".QWT")
                Else
                    filePath = String.Format("{0}.QWT", filePath)
                End If
            End If
            ' Assigning Text raises TextChanged on the box, so the chosen path goes through the
            ' same checks as typed input.
            DestinationFileTextBox.Text = filePath
        End If
    End Sub

    ''' <summary>
    ''' These properties read the controls directly, so they return whatever the controls hold when
    ''' read. FileName is the raw, untrimmed text.
    ''' </summary>
    Public ReadOnly Property FileName As String
        Get
            Return DestinationFileTextBox.Text
        End Get
    End Property

    Public ReadOnly Property Title As String
        Get
            Return DestinationTitleTextBox.Text
        End Get
    End Property

    Public ReadOnly Property SaveData As Boolean
        Get
            Return SaveDataCheckBox.Checked
        End Get
    End Property

    Public ReadOnly Property SaveScript As Boolean
        Get
            Return SaveScriptCheckBox.Checked
        End Get
    End Property


    Public ReadOnly Property SaveLogs As Boolean
        Get
            Return SaveLogsCheckBox.Checked
        End Get
    End Property

    Public ReadOnly Property SaveViews As Boolean
        Get
            Return SaveViewsCheckBox.Checked
        End Get
    End Property

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        Dim destinationFilePath = DestinationFileTextBox.Text
        ' Shows the conflict list for the current destination text modally, and the Using block
        ' disposes the dialog when it closes.
        Using fileOverrideView As New SaveApplicationAsFileOverrideDialog(destinationFilePath, AdminViewModel.Instance.CurrentApplication.GetModel())
            fileOverrideView.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Sets Save and the warning panel from the destination text. Empty text hides the warning. A
    ''' wrong extension or a path equal to the source disables Save and shows a warning without the
    ''' conflicts link. Any other path enables Save and shows the link only when conflicts exist.
    ''' </summary>
    Private Sub DestinationFileTextBox_TextChanged(sender As Object, e As EventArgs)
        Try

            Dim destinationFilePath = DestinationFileTextBox.Text
            If String.IsNullOrEmpty(destinationFilePath) Then
                WarningPanel.Visible = False
                SaveButton.Enabled = False
            Else
                If Not Path.GetExtension(destinationFilePath).Equals(".QWT", StringComparison.InvariantCultureIgnoreCase) Then
                    SaveButton.Enabled = False
                    WarningLabel.Text = "The file path in 'New Application Path' must end with the .QWT extension."
                    LinkToConflicts.Visible = False
                    WarningPanel.Visible = True
                ElseIf destinationFilePath.Equals(SourceFileNameTextBox.Text, StringComparison.InvariantCultureIgnoreCase) Then
                    SaveButton.Enabled = False
                    WarningLabel.Text = "The file path in 'New Application Path' is the same as the current application path. Please choose a different location."
                    LinkToConflicts.Visible = False
                    WarningPanel.Visible = True
                Else
                    SaveButton.Enabled = True
                    ' The dialog is created only to call HasConflicts. It is never shown and is
                    ' disposed at End Using.
                    Using fileOverrideView As New SaveApplicationAsFileOverrideDialog(destinationFilePath, AdminViewModel.Instance.CurrentApplication.GetModel())
                        If fileOverrideView.HasConflicts() Then
                            WarningLabel.Text = My.Resources.labels.SaveAsWarning
                            LinkToConflicts.Visible = True
                            WarningPanel.Visible = True
                        Else
                            WarningPanel.Visible = False
                        End If
                    End Using
                End If
            End If

        Catch ex As Exception
            ' Errors are logged and reported, and the handler does not rethrow. Controls keep the
            ' state set before the failure, so Save stays enabled if the conflict check throws.
            _Logger.LogError(ex, "[{name}], Unexpected error.", NameOf(DestinationFileTextBox_TextChanged))
            MessageBox.Show("An error occurred while checking the destination file: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
