<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeleteApplicationDialog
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.MessageLabel = New System.Windows.Forms.Label()
        Me.ArchiveCheckBox = New System.Windows.Forms.CheckBox()
        Me.DeleteDataRadioButton = New System.Windows.Forms.RadioButton()
        Me.DeleteApplicationRadioButton = New System.Windows.Forms.RadioButton()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(277, 274)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 3
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 4
        Me.Cancel_Button.Text = "Cancel"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.CloneApplication32x32
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(12, 14)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(64, 64)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'MessageLabel
        '
        Me.MessageLabel.Location = New System.Drawing.Point(82, 23)
        Me.MessageLabel.Name = "MessageLabel"
        Me.MessageLabel.Size = New System.Drawing.Size(338, 45)
        Me.MessageLabel.TabIndex = 2
        Me.MessageLabel.Text = "Label1"
        Me.MessageLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ArchiveCheckBox
        '
        Me.ArchiveCheckBox.AutoSize = True
        Me.ArchiveCheckBox.Location = New System.Drawing.Point(33, 211)
        Me.ArchiveCheckBox.Name = "ArchiveCheckBox"
        Me.ArchiveCheckBox.Size = New System.Drawing.Size(81, 17)
        Me.ArchiveCheckBox.TabIndex = 2
        Me.ArchiveCheckBox.Text = "CheckBox1"
        Me.ArchiveCheckBox.UseVisualStyleBackColor = True
        '
        'DeleteDataRadioButton
        '
        Me.DeleteDataRadioButton.AutoSize = True
        Me.DeleteDataRadioButton.Location = New System.Drawing.Point(33, 122)
        Me.DeleteDataRadioButton.Name = "DeleteDataRadioButton"
        Me.DeleteDataRadioButton.Size = New System.Drawing.Size(90, 17)
        Me.DeleteDataRadioButton.TabIndex = 0
        Me.DeleteDataRadioButton.TabStop = True
        Me.DeleteDataRadioButton.Text = "RadioButton1"
        Me.DeleteDataRadioButton.UseVisualStyleBackColor = True
        '
        'DeleteApplicationRadioButton
        '
        Me.DeleteApplicationRadioButton.AutoSize = True
        Me.DeleteApplicationRadioButton.Location = New System.Drawing.Point(33, 156)
        Me.DeleteApplicationRadioButton.Name = "DeleteApplicationRadioButton"
        Me.DeleteApplicationRadioButton.Size = New System.Drawing.Size(90, 17)
        Me.DeleteApplicationRadioButton.TabIndex = 1
        Me.DeleteApplicationRadioButton.TabStop = True
        Me.DeleteApplicationRadioButton.Text = "RadioButton2"
        Me.DeleteApplicationRadioButton.UseVisualStyleBackColor = True
        '
        'DeleteApplicationDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(435, 315)
        Me.Controls.Add(Me.DeleteApplicationRadioButton)
        Me.Controls.Add(Me.DeleteDataRadioButton)
        Me.Controls.Add(Me.ArchiveCheckBox)
        Me.Controls.Add(Me.MessageLabel)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DeleteApplicationDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Delete Application"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents MessageLabel As Label
    Friend WithEvents ArchiveCheckBox As CheckBox
    Friend WithEvents DeleteDataRadioButton As RadioButton
    Friend WithEvents DeleteApplicationRadioButton As RadioButton
End Class
