''' <summary>
''' A dialog that copies one application file to a new destination and then opens the copy. On load
''' it fills the source list from the recent-files setting and preselects the current application.
''' OK checks both paths, calls CloseApplication with the destination, asks the data service to
''' clone with the chosen view, log, script and data options, and then loads the destination. The
''' browse buttons fill the path boxes, flag an existing destination file and suggest a title.
''' </summary>
Public Class CloneApplicationDialog

    Inherits System.Windows.Forms.Form

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        SourceApplicationComboBox.Items.AddRange(AdminViewModel.Instance.Settings.RecentFiles.ToArray())
        If AdminViewModel.Instance.CurrentApplication IsNot Nothing Then
            ' FindStringExact returns -1 when the current file is not among the recent files,
            ' which leaves the list with no selection.
            SourceApplicationComboBox.SelectedIndex = SourceApplicationComboBox.FindStringExact(AdminViewModel.Instance.CurrentApplication.FileName)
        End If

        ' The warning text is set once but stays hidden until a browsed destination turns out to
        ' exist already.
        WarningLabel.Text = StringResources.Instance.GetString("SaveAsWarning")
        WarningLabel.Visible = False
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Text is read instead of SelectedItem, so a path typed or browsed that is not in the list
        ' is accepted.
        Dim applicationPath As String = SourceApplicationComboBox.Text
        Dim destinationPath As String = DestinationTextBox.Text

        If String.IsNullOrEmpty(applicationPath) Then
            MessageBox.Show("Invalid source Application file.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            SourceApplicationComboBox.Focus()
            Return
        End If

        ' Checks run in order from source to destination. Each failure focuses the box at fault
        ' and returns, so the dialog stays open for correction.
        If Not Utils.FileExists(applicationPath) Then
            MessageBox.Show("Source Application file not found.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            SourceApplicationComboBox.Focus()
            Return
        End If

        If String.IsNullOrEmpty(destinationPath) Then
            MessageBox.Show("Invalid destination Application file.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            DestinationTextBox.Focus()
            Return
        End If

        If Not Utils.IsValidPath(destinationPath) Then
            MessageBox.Show("Destination is not a valid path.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            DestinationTextBox.Focus()
            Return
        End If

        If Not Utils.PathExists(destinationPath) Then
            MessageBox.Show("Destination path does not exist.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            DestinationTextBox.Focus()
            Return
        End If

        Dim hasError As Boolean
        Try
            ' GetFullPath resolves relative parts, so "app.x" and ".\app.x" compare equal, and
            ' case is ignored. Malformed paths make it throw, which the Catch reports and treats
            ' as an error.
            hasError = String.Equals(System.IO.Path.GetFullPath(applicationPath), System.IO.Path.GetFullPath(destinationPath), StringComparison.OrdinalIgnoreCase)
            If hasError Then
                MessageBox.Show("Source and destination paths point to the same file.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            hasError = True
            MessageBox.Show(ex.Message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        If hasError Then Return

        ' The destination is closed before the clone writes it and loaded only after the clone
        ' returns.
        AdminViewModel.Instance.CloseApplication(DestinationTextBox.Text)
        AdminViewModel.Instance.DataService.CloneApplication(SourceApplicationComboBox.Text, DestinationTextBox.Text, TitleTextBox.Text,
                                                             CloneViewsCheckBox.Checked, CloneLogsCheckBox.Checked,
                                                             CloneScriptCheckBox.Checked, CloneDataCheckBox.Checked, False)
        AdminViewModel.Instance.LoadApplication(DestinationTextBox.Text)

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub BrowseSourceButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseSourceButton.Click
        ' An empty result, as from a cancelled dialog, leaves the current source text unchanged.
        Dim filePath As String = Utils.GetOpenFileName(Me, "", True)
        If Not String.IsNullOrEmpty(filePath) Then
            SourceApplicationComboBox.Text = filePath
        End If
    End Sub

    Private Sub BrowseDestinationButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseDestinationButton.Click
        ' The suggested name is the source file part plus "_Clone"; if GetFilePart yields "Sales",
        ' the suggestion is "Sales_Clone".
        Dim destinationAppFile As String = Utils.GetSaveFileName(Me, "New Application", Utils.GetFilePart(SourceApplicationComboBox.Text, False) + "_Clone", "")

        ' The warning reflects only the last browse; typing a path by hand does not update it.
        If Utils.FileExists(destinationAppFile) Then
            WarningLabel.Visible = True
        Else
            WarningLabel.Visible = False
        End If

        DestinationTextBox.Text = destinationAppFile
        ' A title is derived from the destination only when the box is empty, so a title the user
        ' typed is kept.
        If String.IsNullOrEmpty(TitleTextBox.Text) Then TitleTextBox.Text = Utils.GetFilePart(destinationAppFile, False)
    End Sub
End Class
