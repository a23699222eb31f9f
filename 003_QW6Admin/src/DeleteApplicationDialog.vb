''' <summary>
''' A modal form that asks the user how an application should be removed: whether to archive it, and
''' whether to delete only its data or the whole application. OK closes the form only after a second
''' Yes/No confirmation. Its Boolean properties read and write the check box and radio buttons
''' directly, so a caller can preset or disable choices before showing the form and read them back
''' after it returns OK.
''' </summary>
Public Class DeleteApplicationDialog
    Inherits System.Windows.Forms.Form


    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Me.PictureBox1.Image = SystemIcons.Warning.ToBitmap
        ' All captions are filled in when the form loads, so they come from StringResources at
        ' that moment rather than from design-time text.
        Me.MessageLabel.Text = StringResources.Instance.GetString("DeleteApplicationMessage")
        Me.ArchiveCheckBox.Text = StringResources.Instance.GetString("DeleteApplicationOption1")
        Me.DeleteDataRadioButton.Text = StringResources.Instance.GetString("DeleteApplicationOption2")
        Me.DeleteApplicationRadioButton.Text = StringResources.Instance.GetString("DeleteApplicationOption3")
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' The default button is No, so pressing Enter declines. Answering No leaves the form open
        ' with DialogResult unchanged.
        If MessageBox.Show(StringResources.Instance.GetString("ConfirmDeleteApplicationMessage"), "Confirm Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Public Property ArchiveApplication() As Boolean
        Get
            Return Me.ArchiveCheckBox.Checked
        End Get
        Set(ByVal value As Boolean)
            Me.ArchiveCheckBox.Checked = value
        End Set
    End Property

    Public Property DeleteApplication() As Boolean
        Get
            Return Me.DeleteApplicationRadioButton.Checked
        End Get
        Set(ByVal value As Boolean)
            Me.DeleteApplicationRadioButton.Checked = value
        End Set
    End Property

    Public Property DeleteApplicationData() As Boolean
        Get
            Return Me.DeleteDataRadioButton.Checked
        End Get
        Set(ByVal value As Boolean)
            Me.DeleteDataRadioButton.Checked = value
        End Set
    End Property

    Public Property DeleteApplicationEnabled() As Boolean
        Get
            Return Me.DeleteApplicationRadioButton.Enabled
        End Get
        Set(ByVal value As Boolean)
            ' Disabling the button does not clear its Checked state, so DeleteApplication can
            ' still return True while the button is disabled.
            Me.DeleteApplicationRadioButton.Enabled = value
        End Set
    End Property

    Public Property DeleteApplicationDataEnabled() As Boolean
        Get
            Return Me.DeleteDataRadioButton.Enabled
        End Get
        Set(ByVal value As Boolean)
            Me.DeleteDataRadioButton.Enabled = value
        End Set
    End Property
End Class
