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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BrowseSourceButton = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BrowseDestinationButton = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ExecuteButton = New System.Windows.Forms.Button()
        Me.ProgressLabel = New System.Windows.Forms.Label()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.KeepLastComboBox = New System.Windows.Forms.ComboBox()
        Me.KeepLastTextBox = New System.Windows.Forms.TextBox()
        Me.DestinationTextBox = New System.Windows.Forms.TextBox()
        Me.SourcePathTextBox = New System.Windows.Forms.TextBox()
        Me.BW = New System.ComponentModel.BackgroundWorker()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(87, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Source directory:"
        '
        'BrowseSourceButton
        '
        Me.BrowseSourceButton.Location = New System.Drawing.Point(509, 11)
        Me.BrowseSourceButton.Name = "BrowseSourceButton"
        Me.BrowseSourceButton.Size = New System.Drawing.Size(75, 23)
        Me.BrowseSourceButton.TabIndex = 2
        Me.BrowseSourceButton.Text = "Browse"
        Me.BrowseSourceButton.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(11, 57)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Destination Path:"
        '
        'BrowseDestinationButton
        '
        Me.BrowseDestinationButton.Location = New System.Drawing.Point(509, 52)
        Me.BrowseDestinationButton.Name = "BrowseDestinationButton"
        Me.BrowseDestinationButton.Size = New System.Drawing.Size(75, 23)
        Me.BrowseDestinationButton.TabIndex = 5
        Me.BrowseDestinationButton.Text = "Browse"
        Me.BrowseDestinationButton.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(11, 100)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(58, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Keep Last:"
        '
        'ExecuteButton
        '
        Me.ExecuteButton.Location = New System.Drawing.Point(509, 96)
        Me.ExecuteButton.Name = "ExecuteButton"
        Me.ExecuteButton.Size = New System.Drawing.Size(75, 23)
        Me.ExecuteButton.TabIndex = 10
        Me.ExecuteButton.Text = "Execute"
        Me.ExecuteButton.UseVisualStyleBackColor = True
        '
        'ProgressLabel
        '
        Me.ProgressLabel.AutoEllipsis = True
        Me.ProgressLabel.Location = New System.Drawing.Point(12, 156)
        Me.ProgressLabel.Name = "ProgressLabel"
        Me.ProgressLabel.Size = New System.Drawing.Size(481, 13)
        Me.ProgressLabel.TabIndex = 11
        Me.ProgressLabel.Text = "Ready"
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(521, 151)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 12
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'KeepLastComboBox
        '
        Me.KeepLastComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.KeepLastComboBox.FormattingEnabled = True
        Me.KeepLastComboBox.Location = New System.Drawing.Point(198, 97)
        Me.KeepLastComboBox.Name = "KeepLastComboBox"
        Me.KeepLastComboBox.Size = New System.Drawing.Size(121, 21)
        Me.KeepLastComboBox.TabIndex = 8
        '
        'KeepLastTextBox
        '
        Me.KeepLastTextBox.Location = New System.Drawing.Point(105, 97)
        Me.KeepLastTextBox.Name = "KeepLastTextBox"
        Me.KeepLastTextBox.Size = New System.Drawing.Size(87, 20)
        Me.KeepLastTextBox.TabIndex = 7
        '
        'DestinationTextBox
        '
        Me.DestinationTextBox.Location = New System.Drawing.Point(105, 54)
        Me.DestinationTextBox.Name = "DestinationTextBox"
        Me.DestinationTextBox.Size = New System.Drawing.Size(398, 20)
        Me.DestinationTextBox.TabIndex = 4
        '
        'SourcePathTextBox
        '
        Me.SourcePathTextBox.Location = New System.Drawing.Point(105, 12)
        Me.SourcePathTextBox.Name = "SourcePathTextBox"
        Me.SourcePathTextBox.Size = New System.Drawing.Size(398, 20)
        Me.SourcePathTextBox.TabIndex = 1
        '
        'BW
        '
        Me.BW.WorkerReportsProgress = True
        Me.BW.WorkerSupportsCancellation = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BrowseDestinationButton)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.SourcePathTextBox)
        Me.Panel1.Controls.Add(Me.ExecuteButton)
        Me.Panel1.Controls.Add(Me.BrowseSourceButton)
        Me.Panel1.Controls.Add(Me.KeepLastComboBox)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.KeepLastTextBox)
        Me.Panel1.Controls.Add(Me.DestinationTextBox)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Location = New System.Drawing.Point(12, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(597, 126)
        Me.Panel1.TabIndex = 13
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 187)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(503, 23)
        Me.ProgressBar1.TabIndex = 14
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(621, 222)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.ProgressLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.ShowIcon = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Form1"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SourcePathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents BrowseSourceButton As System.Windows.Forms.Button
    Friend WithEvents DestinationTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BrowseDestinationButton As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents KeepLastTextBox As System.Windows.Forms.TextBox
    Friend WithEvents KeepLastComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ExecuteButton As System.Windows.Forms.Button
    Friend WithEvents ProgressLabel As System.Windows.Forms.Label
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents BW As System.ComponentModel.BackgroundWorker
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar

End Class
