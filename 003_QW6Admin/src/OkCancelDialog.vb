''' <summary>
''' The frame of the small dialogs of the editors: labelled rows above OK and Cancel.
''' </summary>
Public Class OkCancelDialog
    Inherits Form

    Private ReadOnly _OkButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
    Private ReadOnly _CancelButton As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
    Private _Top As Integer = 12

    Public Sub New()
        Controls.AddRange({_OkButton, _CancelButton})
        AcceptButton = _OkButton
        CancelButton = _CancelButton
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(480, 50)
    End Sub

    ''' <summary>
    ''' Adds a row: the label, the control and, when browse is given, a "..." button whose result
    ''' (when not empty) becomes the control's text. The dialog grows to hold it.
    ''' </summary>
    Protected Function AddRow(Of T As Control)(label As String, control As T, Optional browse As Func(Of String) = Nothing) As T
        Dim left = 12
        If label <> "" Then
            Controls.Add(New Label With {.Text = label, .AutoSize = True, .Location = New Point(12, _Top + 3)})
            left = 130
        End If
        If control.Width < 300 AndAlso Not TypeOf control Is Label AndAlso Not TypeOf control Is ButtonBase Then control.Width = 300
        control.Location = New Point(left, _Top)
        Controls.Add(control)
        Dim right = control.Right
        If browse IsNot Nothing Then
            Dim button As New Button With {.Text = "...", .Width = 30, .Location = New Point(right + 6, _Top - 1)}
            AddHandler button.Click, Sub()
                                         Dim result = browse()
                                         If Not String.IsNullOrEmpty(result) Then control.Text = result
                                     End Sub
            Controls.Add(button)
            right = button.Right
        End If
        _Top += control.Height + 8
        ClientSize = New Size(Math.Max(ClientSize.Width, right + 12), _Top + 42)
        _CancelButton.Location = New Point(ClientSize.Width - _CancelButton.Width - 12, _Top + 8)
        _OkButton.Location = New Point(_CancelButton.Left - _OkButton.Width - 6, _Top + 8)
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
