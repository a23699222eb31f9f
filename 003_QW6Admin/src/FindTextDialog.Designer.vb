<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FindTextDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.FindTextBox = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.MatchCaseCheckBox = New System.Windows.Forms.CheckBox
        Me.FindWordCheckBox = New System.Windows.Forms.CheckBox
        Me.SearchUpCheckBox = New System.Windows.Forms.CheckBox
        Me.FindNextButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Find what:"
        '
        'FindTextBox
        '
        Me.FindTextBox.Location = New System.Drawing.Point(16, 30)
        Me.FindTextBox.Name = "FindTextBox"
        Me.FindTextBox.Size = New System.Drawing.Size(286, 20)
        Me.FindTextBox.TabIndex = 2
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.SearchUpCheckBox)
        Me.GroupBox1.Controls.Add(Me.FindWordCheckBox)
        Me.GroupBox1.Controls.Add(Me.MatchCaseCheckBox)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 67)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(286, 128)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Find options"
        '
        'MatchCaseCheckBox
        '
        Me.MatchCaseCheckBox.AutoSize = True
        Me.MatchCaseCheckBox.Location = New System.Drawing.Point(21, 32)
        Me.MatchCaseCheckBox.Name = "MatchCaseCheckBox"
        Me.MatchCaseCheckBox.Size = New System.Drawing.Size(82, 17)
        Me.MatchCaseCheckBox.TabIndex = 0
        Me.MatchCaseCheckBox.Text = "Match case"
        Me.MatchCaseCheckBox.UseVisualStyleBackColor = True
        '
        'FindWordCheckBox
        '
        Me.FindWordCheckBox.AutoSize = True
        Me.FindWordCheckBox.Location = New System.Drawing.Point(21, 55)
        Me.FindWordCheckBox.Name = "FindWordCheckBox"
        Me.FindWordCheckBox.Size = New System.Drawing.Size(103, 17)
        Me.FindWordCheckBox.TabIndex = 1
        Me.FindWordCheckBox.Text = "Find whole word"
        Me.FindWordCheckBox.UseVisualStyleBackColor = True
        '
        'SearchUpCheckBox
        '
        Me.SearchUpCheckBox.AutoSize = True
        Me.SearchUpCheckBox.Location = New System.Drawing.Point(21, 78)
        Me.SearchUpCheckBox.Name = "SearchUpCheckBox"
        Me.SearchUpCheckBox.Size = New System.Drawing.Size(75, 17)
        Me.SearchUpCheckBox.TabIndex = 2
        Me.SearchUpCheckBox.Text = "Search up"
        Me.SearchUpCheckBox.UseVisualStyleBackColor = True
        '
        'FindNextButton
        '
        Me.FindNextButton.Location = New System.Drawing.Point(146, 212)
        Me.FindNextButton.Name = "FindNextButton"
        Me.FindNextButton.Size = New System.Drawing.Size(75, 23)
        Me.FindNextButton.TabIndex = 4
        Me.FindNextButton.Text = "Find Next"
        Me.FindNextButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(227, 212)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 5
        Me.CloseButton.Text = "Close"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'FindTextDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(314, 248)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.FindNextButton)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.FindTextBox)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FindTextDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Find..."
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents FindTextBox As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents SearchUpCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents FindWordCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents MatchCaseCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents FindNextButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
End Class
