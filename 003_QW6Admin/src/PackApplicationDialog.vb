' Lets the user choose a source application, from recent files or a file browser, plus a
' destination path, and asks the shared AdminViewModel to pack it. OnLoad prefills both fields
' from the current application. The browse buttons change a field only when a file name comes
' back. OK runs the control validators and packs and closes only if none cancels.
Imports System.ComponentModel
Imports System.IO
Imports PELTENOR.Data
Imports PELTENOR.Tools

Public Class PackApplicationDialog

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        SourceApplicationComboBox.Items.AddRange(AdminViewModel.Instance.Settings.RecentFiles.ToArray())

        If AdminViewModel.Instance.CurrentApplication IsNot Nothing Then
            ' FindStringExact returns -1 when the name is not among the recent files, which leaves
            ' nothing selected.
            SourceApplicationComboBox.SelectedIndex = SourceApplicationComboBox.FindStringExact(AdminViewModel.Instance.CurrentApplication.FileName)
            ' Example: a current file name of "sales.xml" gives a destination of "sales.zip".
            DestinationTextBox.Text = Path.ChangeExtension(AdminViewModel.Instance.CurrentApplication.FileName, ".zip")
        End If

    End Sub


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        ' ValidateChildren is false if any child's Validating handler set Cancel, and then the
        ' dialog stays open.
        If ValidateChildren() Then

            ' The combo's Text is used, so a typed or browsed path works even if it is not in the
            ' list.
            AdminViewModel.Instance.PackApplication(SourceApplicationComboBox.Text, DestinationTextBox.Text)

            Me.DialogResult = System.Windows.Forms.DialogResult.OK

            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Me.Close()
    End Sub

    Private Sub BrowseSourceButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BrowseSourceButton.Click

        Dim fileName As String = Utils.GetOpenFileName(Me, AppConstants.OpenApplication, True)

        If Not String.IsNullOrEmpty(fileName) Then
            SourceApplicationComboBox.Text = fileName
        End If

    End Sub

    Private Sub BrowseDestinationButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BrowseDestinationButton.Click

        ' When there is no current application, the null-conditional passes Nothing for both
        ' folder and name.
        Dim fileName As String = Utils.GetSavePackageFileName(Me, AdminViewModel.Instance.CurrentApplication?.FilePath, AdminViewModel.Instance.CurrentApplication?.FileName)


        If Not String.IsNullOrEmpty(fileName) Then
            DestinationTextBox.Text = fileName
        End If

    End Sub

    Private Sub SourceTextBox_Validating(ByVal sender As Object, ByVal e As CancelEventArgs)

        ' Emptiness is tested first, so the file and path checks never see an empty string.
        If String.IsNullOrEmpty(SourceApplicationComboBox.Text) Then
            MessageBox.Show("Source Application file is required.")
            e.Cancel = True
        ElseIf Not Utils.FileExists(SourceApplicationComboBox.Text) Then
            MessageBox.Show("Source Application file not found.")
            e.Cancel = True
        ElseIf Not Utils.IsValidPath(SourceApplicationComboBox.Text) Then
            MessageBox.Show("The specified source path is invalid.")
            e.Cancel = True
        End If

    End Sub

    Private Sub DestinationTextBox_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles DestinationTextBox.Validating


        ' An empty destination passes validation; only a non-empty path is checked.
        If Not String.IsNullOrEmpty(DestinationTextBox.Text) Then
            If Not Utils.IsValidPath(DestinationTextBox.Text) Then
                MessageBox.Show("The specified destination path is invalid.")
                e.Cancel = True
            End If
        End If

    End Sub

End Class
