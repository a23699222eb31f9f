''' <summary>
''' The frame of the small dialogs of the editors: labelled rows above OK and Cancel.
''' </summary>
Public Class OkCancelDialog
    Inherits Form

    Protected ReadOnly Rows As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 3, .AutoSize = True, .Padding = New Padding(8)}
    Private ReadOnly _OkButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
    Private ReadOnly _CancelButton As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True, .Padding = New Padding(8)}
        buttons.Controls.AddRange({_CancelButton, _OkButton})
        Controls.Add(Rows)
        Controls.Add(buttons)
        AcceptButton = _OkButton
        CancelButton = _CancelButton
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
    End Sub

    ''' <summary>
    ''' Adds a row: the label, the control and, when browse is given, a "..." button whose result
    ''' (when not empty) becomes the control's text.
    ''' </summary>
    Protected Function AddRow(Of T As Control)(label As String, control As T, Optional browse As Func(Of String) = Nothing) As T
        Rows.Controls.Add(New Label With {.Text = label, .AutoSize = True, .Anchor = AnchorStyles.Left})
        If control.Width < 300 Then control.Width = 300
        Rows.Controls.Add(control)
        If browse IsNot Nothing Then
            Dim button As New Button With {.Text = "...", .Width = 30}
            AddHandler button.Click, Sub()
                                         Dim result = browse()
                                         If Not String.IsNullOrEmpty(result) Then control.Text = result
                                     End Sub
            Rows.Controls.Add(button)
        Else
            Rows.SetColumnSpan(control, 2)
        End If
        Return control
    End Function

    ''' <summary>
    ''' Closing with OK runs ValidateInput; a message from it keeps the dialog open.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If DialogResult = DialogResult.OK Then
            Dim problem = ValidateInput()
            If Not String.IsNullOrEmpty(problem) Then
                MessageBox.Show(Me, problem, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                e.Cancel = True
            End If
        End If
        MyBase.OnFormClosing(e)
    End Sub

    Protected Overridable Function ValidateInput() As String
        Return Nothing
    End Function

End Class
