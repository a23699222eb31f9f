<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.BW = New System.ComponentModel.BackgroundWorker()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SourcePathTextBox = New System.Windows.Forms.TextBox()
        Me.BrowseSourceButton = New System.Windows.Forms.Button()
        Me.ExecuteButton = New System.Windows.Forms.Button()
        Me.ProgressLabel = New System.Windows.Forms.Label()
        Me.LogFileLinkLabel = New System.Windows.Forms.LinkLabel()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(15, 123)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(506, 23)
        Me.ProgressBar1.TabIndex = 17
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(527, 123)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 16
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'BW
        '
        Me.BW.WorkerReportsProgress = True
        Me.BW.WorkerSupportsCancellation = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.SourcePathTextBox)
        Me.Panel1.Controls.Add(Me.BrowseSourceButton)
        Me.Panel1.Location = New System.Drawing.Point(12, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(597, 76)
        Me.Panel1.TabIndex = 18
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(144, 13)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Source Application Directory:"
        '
        'SourcePathTextBox
        '
        Me.SourcePathTextBox.Location = New System.Drawing.Point(3, 32)
        Me.SourcePathTextBox.Name = "SourcePathTextBox"
        Me.SourcePathTextBox.Size = New System.Drawing.Size(548, 20)
        Me.SourcePathTextBox.TabIndex = 17
        '
        'BrowseSourceButton
        '
        Me.BrowseSourceButton.Location = New System.Drawing.Point(557, 29)
        Me.BrowseSourceButton.Name = "BrowseSourceButton"
        Me.BrowseSourceButton.Size = New System.Drawing.Size(33, 23)
        Me.BrowseSourceButton.TabIndex = 16
        Me.BrowseSourceButton.Text = "..."
        Me.BrowseSourceButton.UseVisualStyleBackColor = True
        '
        'ExecuteButton
        '
        Me.ExecuteButton.Location = New System.Drawing.Point(527, 94)
        Me.ExecuteButton.Name = "ExecuteButton"
        Me.ExecuteButton.Size = New System.Drawing.Size(75, 23)
        Me.ExecuteButton.TabIndex = 22
        Me.ExecuteButton.Text = "Execute"
        Me.ExecuteButton.UseVisualStyleBackColor = True
        '
        'ProgressLabel
        '
        Me.ProgressLabel.AutoEllipsis = True
        Me.ProgressLabel.Location = New System.Drawing.Point(12, 99)
        Me.ProgressLabel.Name = "ProgressLabel"
        Me.ProgressLabel.Size = New System.Drawing.Size(509, 18)
        Me.ProgressLabel.TabIndex = 21
        Me.ProgressLabel.Text = "Ready"
        '
        'LogFileLinkLabel
        '
        Me.LogFileLinkLabel.AutoSize = True
        Me.LogFileLinkLabel.Location = New System.Drawing.Point(15, 170)
        Me.LogFileLinkLabel.Name = "LogFileLinkLabel"
        Me.LogFileLinkLabel.Size = New System.Drawing.Size(145, 13)
        Me.LogFileLinkLabel.TabIndex = 23
        Me.LogFileLinkLabel.TabStop = True
        Me.LogFileLinkLabel.Text = "Click here to view the log file."
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(621, 211)
        Me.Controls.Add(Me.LogFileLinkLabel)
        Me.Controls.Add(Me.ExecuteButton)
        Me.Controls.Add(Me.ProgressLabel)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form1"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents CancelButton As Button
    Friend WithEvents BW As System.ComponentModel.BackgroundWorker
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents SourcePathTextBox As TextBox
    Friend WithEvents BrowseSourceButton As Button
    Friend WithEvents ExecuteButton As Button
    Friend WithEvents ProgressLabel As Label
    Friend WithEvents LogFileLinkLabel As LinkLabel
End Class
