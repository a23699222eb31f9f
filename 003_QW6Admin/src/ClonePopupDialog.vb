''' <summary>
''' Copies an existing popup file to a new path and gives the copy a new title. On load, the source
''' list is filled with popups found in the last directory stored in the shared settings, if one is
''' stored. OK first validates every child control, and each of the three fields must be non-empty,
''' or a message appears and the dialog stays open. Once validation passes, the popup is cloned, the
''' destination schema is loaded back, its title is set and saved, and the dialog closes with OK.
''' The browse buttons fill the source and destination fields from file dialogs that open in that
''' same directory.
''' </summary>
Public Class ClonePopupDialog

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' With no stored directory, the list stays empty and the source must be typed or browsed.
        If Not String.IsNullOrEmpty(AdminViewModel.Instance.Settings.LastDirectory) Then
            SourceComboBox.Items.AddRange(AdminViewModel.Instance.FindPopupsInDirectory(AdminViewModel.Instance.Settings.LastDirectory))
        End If

    End Sub

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        ' ValidateChildren raises the Validating handlers below, and any handler that sets
        ' e.Cancel makes it return False, so nothing is cloned.
        If ValidateChildren() Then
            AdminViewModel.Instance.DataService.ClonePopup(SourceComboBox.Text, DestinationTextBox.Text)

            ' The schema is read from the destination only after ClonePopup has created it, so the
            ' title is written onto the copy and the source keeps its own.
            Dim popupSchema = AdminViewModel.Instance.DataService.LoadPopupSchema(DestinationTextBox.Text)
            popupSchema.Title = TitleTextBox.Text
            AdminViewModel.Instance.DataService.SavePopupSchema(popupSchema)

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub SourceComboBox_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles SourceComboBox.Validating
        If String.IsNullOrEmpty(SourceComboBox.Text) Then
            MessageBox.Show("Source popup cannot be null.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Cancelling keeps focus on the empty field and makes ValidateChildren return False.
            e.Cancel = True
        End If
    End Sub

    Private Sub DestinationTextBox_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles DestinationTextBox.Validating
        If String.IsNullOrEmpty(DestinationTextBox.Text) Then
            MessageBox.Show("Destination popup cannot be null.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Cancel = True
        End If
    End Sub

    Private Sub TitleTextBox_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TitleTextBox.Validating
        If String.IsNullOrEmpty(TitleTextBox.Text) Then
            MessageBox.Show("Popup title cannot be null.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Reads and writes the combo box text directly, so a value set before the dialog is shown
    ''' appears as the preselected source.
    ''' </summary>
    Public Property SourcePopup() As String
        Get
            Return SourceComboBox.Text
        End Get
        Set(ByVal value As String)
            SourceComboBox.Text = value
        End Set
    End Property

    Public Property DestinationPopup() As String
        Get
            Return DestinationTextBox.Text
        End Get
        Set(ByVal value As String)
            DestinationTextBox.Text = value
        End Set
    End Property

    Private Sub BrowseSourceButton_Click(sender As Object, e As EventArgs) Handles BrowseSourceButton.Click
        Using dialog As New OpenFileDialog()
            dialog.Title = "Source Popup"
            dialog.Filter = "Popup Files |*.QPT"
            dialog.InitialDirectory = AdminViewModel.Instance.Settings.LastDirectory
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                SourceComboBox.Text = dialog.FileName
            End If
        End Using
    End Sub

    Private Sub BrowseDestinationButton_Click(sender As Object, e As EventArgs) Handles BrowseDestinationButton.Click
        Using dialog As New SaveFileDialog()
            dialog.Title = "Destination Popup"
            dialog.Filter = "Popup Files |*.QPT"
            dialog.InitialDirectory = AdminViewModel.Instance.Settings.LastDirectory
            ' Asks before an existing file is picked as the destination in this browse dialog.
            dialog.OverwritePrompt = True
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                DestinationTextBox.Text = dialog.FileName
            End If
        End Using
    End Sub
End Class
