<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HelpViewer
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.HelpWebBrowser = New System.Windows.Forms.WebBrowser()
        Me.HelpCaptionLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'HelpWebBrowser
        '
        Me.HelpWebBrowser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HelpWebBrowser.Location = New System.Drawing.Point(0, 23)
        Me.HelpWebBrowser.MinimumSize = New System.Drawing.Size(20, 20)
        Me.HelpWebBrowser.Name = "HelpWebBrowser"
        Me.HelpWebBrowser.Size = New System.Drawing.Size(444, 351)
        Me.HelpWebBrowser.TabIndex = 8
        '
        'HelpCaptionLabel
        '
        Me.HelpCaptionLabel.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.HelpCaptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HelpCaptionLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.HelpCaptionLabel.Location = New System.Drawing.Point(0, 0)
        Me.HelpCaptionLabel.Name = "HelpCaptionLabel"
        Me.HelpCaptionLabel.Size = New System.Drawing.Size(444, 23)
        Me.HelpCaptionLabel.TabIndex = 7
        Me.HelpCaptionLabel.Text = "Variable View Help"
        Me.HelpCaptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'HelpViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.HelpWebBrowser)
        Me.Controls.Add(Me.HelpCaptionLabel)
        Me.Name = "HelpViewer"
        Me.Size = New System.Drawing.Size(444, 374)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents HelpWebBrowser As System.Windows.Forms.WebBrowser
    Private WithEvents HelpCaptionLabel As System.Windows.Forms.Label
End Class
