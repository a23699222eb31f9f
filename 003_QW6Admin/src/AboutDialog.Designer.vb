<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutDialog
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
        Me.OKButton = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Button1 = New System.Windows.Forms.Button
        Me.LicenseNameLabel = New System.Windows.Forms.Label
        Me.LicenseNumberLabel = New System.Windows.Forms.Label
        Me.VersionNumberLabel = New System.Windows.Forms.Label
        Me.CopyrightLabel = New System.Windows.Forms.Label
        Me.LicenseAgreementTextBox = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'OKButton
        '
        Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKButton.Location = New System.Drawing.Point(392, 393)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(75, 23)
        Me.OKButton.TabIndex = 0
        Me.OKButton.Text = "Ok"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BackgroundImage = Global.QW6Admin.My.Resources.Resources.QualityWindow_6
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(479, 90)
        Me.Panel1.TabIndex = 1
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(12, 393)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "System Info"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'LicenseNameLabel
        '
        Me.LicenseNameLabel.AutoSize = True
        Me.LicenseNameLabel.Location = New System.Drawing.Point(11, 106)
        Me.LicenseNameLabel.Name = "LicenseNameLabel"
        Me.LicenseNameLabel.Size = New System.Drawing.Size(147, 13)
        Me.LicenseNameLabel.TabIndex = 3
        Me.LicenseNameLabel.Text = "This product is licensed to {0}"
        '
        'LicenseNumberLabel
        '
        Me.LicenseNumberLabel.AutoSize = True
        Me.LicenseNumberLabel.Location = New System.Drawing.Point(12, 136)
        Me.LicenseNumberLabel.Name = "LicenseNumberLabel"
        Me.LicenseNumberLabel.Size = New System.Drawing.Size(99, 13)
        Me.LicenseNumberLabel.TabIndex = 4
        Me.LicenseNumberLabel.Text = "License number {0}"
        '
        'VersionNumberLabel
        '
        Me.VersionNumberLabel.AutoSize = True
        Me.VersionNumberLabel.Location = New System.Drawing.Point(12, 169)
        Me.VersionNumberLabel.Name = "VersionNumberLabel"
        Me.VersionNumberLabel.Size = New System.Drawing.Size(97, 13)
        Me.VersionNumberLabel.TabIndex = 5
        Me.VersionNumberLabel.Text = "Version number {0}"
        '
        'CopyrightLabel
        '
        Me.CopyrightLabel.AutoSize = True
        Me.CopyrightLabel.Location = New System.Drawing.Point(12, 201)
        Me.CopyrightLabel.Name = "CopyrightLabel"
        Me.CopyrightLabel.Size = New System.Drawing.Size(204, 13)
        Me.CopyrightLabel.TabIndex = 6
        Me.CopyrightLabel.Text = "Copyright {0} Lorvilor. All rights reserved."
        '
        'LicenseAgreementTextBox
        '
        Me.LicenseAgreementTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.LicenseAgreementTextBox.Location = New System.Drawing.Point(12, 237)
        Me.LicenseAgreementTextBox.Multiline = True
        Me.LicenseAgreementTextBox.Name = "LicenseAgreementTextBox"
        Me.LicenseAgreementTextBox.ReadOnly = True
        Me.LicenseAgreementTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.LicenseAgreementTextBox.Size = New System.Drawing.Size(455, 150)
        Me.LicenseAgreementTextBox.TabIndex = 7
        Me.LicenseAgreementTextBox.WordWrap = False
        '
        'AboutDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(479, 428)
        Me.Controls.Add(Me.LicenseAgreementTextBox)
        Me.Controls.Add(Me.CopyrightLabel)
        Me.Controls.Add(Me.VersionNumberLabel)
        Me.Controls.Add(Me.LicenseNumberLabel)
        Me.Controls.Add(Me.LicenseNameLabel)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.OKButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "AboutDialog"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents LicenseNameLabel As System.Windows.Forms.Label
    Friend WithEvents LicenseNumberLabel As System.Windows.Forms.Label
    Friend WithEvents VersionNumberLabel As System.Windows.Forms.Label
    Friend WithEvents CopyrightLabel As System.Windows.Forms.Label
    Friend WithEvents LicenseAgreementTextBox As System.Windows.Forms.TextBox

End Class
