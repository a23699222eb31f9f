''' <summary>
''' Shows the file properties of an application: setting ViewModel wraps it in an
''' AppPropertiesViewModel and fills the dialog from that. Bind writes the path label, binds the
''' file list to the grid, and writes each file's name and access rights into the security text box.
''' OK and Cancel set the matching DialogResult and close.
''' </summary>
Public Class ApplicationPropertiesDialog

    Dim _AppPropsViewModel As AppPropertiesViewModel
    Dim _AppViewModel As ApplicationViewModel

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
    End Sub

    Private Sub Bind()

        PathLabel.Text = "Path: " & _AppPropsViewModel.FilePath

        ' Only columns defined on the grid are shown, not one per property of the file items.
        DataGridView1.AutoGenerateColumns = False

        FileSystemBindingSource.DataSource = _AppPropsViewModel.Files
        ' Passing True makes bound controls reread both the list and its item schema.
        FileSystemBindingSource.ResetBindings(True)

        ' Clearing first stops a second assignment from appending to the previous listing.
        SecurityTextBox.Clear()
        For Each file In _AppPropsViewModel.Files
            SecurityTextBox.AppendText(file.Name)
            SecurityTextBox.AppendText(ControlChars.NewLine)
            SecurityTextBox.AppendText(file.GetAccessRights)
            SecurityTextBox.AppendText(ControlChars.NewLine)
        Next

    End Sub

    Public Property ViewModel As ApplicationViewModel
        Get
            ViewModel = _AppViewModel
        End Get
        Set(value As ApplicationViewModel)
            _AppViewModel = value
            ' A new wrapper is built on every assignment, and Bind runs straight away, so the
            ' controls always reflect the latest view model.
            _AppPropsViewModel = New AppPropertiesViewModel(_AppViewModel)
            Bind()
        End Set
    End Property

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub DataGridView1_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles DataGridView1.DataBindingComplete
        ' Resizes columns to fit the headers and all cell contents after every rebinding.
        DataGridView1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
    End Sub
End Class
