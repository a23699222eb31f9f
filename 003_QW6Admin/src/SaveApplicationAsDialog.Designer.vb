<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SaveApplicationAsDialog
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
        Me.DialogTitleLabel = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.MovePicture = New System.Windows.Forms.PictureBox()
        Me.SaveAsPicture = New System.Windows.Forms.PictureBox()
        Me.OptionsGroupBox = New System.Windows.Forms.GroupBox()
        Me.SaveDataCheckBox = New System.Windows.Forms.CheckBox()
        Me.SaveLogsCheckBox = New System.Windows.Forms.CheckBox()
        Me.SaveScriptCheckBox = New System.Windows.Forms.CheckBox()
        Me.SaveViewsCheckBox = New System.Windows.Forms.CheckBox()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.WarningLabel = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.WarningPanel = New System.Windows.Forms.Panel()
        Me.LinkToConflicts = New System.Windows.Forms.LinkLabel()
        Me.OptionsPanel = New System.Windows.Forms.Panel()
        Me.PanelInput = New System.Windows.Forms.Panel()
        Me.DestinationTitleTextBox = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SourceFileNameTextBox = New System.Windows.Forms.TextBox()
        Me.BrowseDestinationButton = New System.Windows.Forms.Button()
        Me.DestinationFileTextBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        CType(Me.MovePicture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SaveAsPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OptionsGroupBox.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.WarningPanel.SuspendLayout()
        Me.OptionsPanel.SuspendLayout()
        Me.PanelInput.SuspendLayout()
        Me.SuspendLayout()
        '
        'DialogTitleLabel
        '
        Me.DialogTitleLabel.AutoSize = True
        Me.DialogTitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DialogTitleLabel.ForeColor = System.Drawing.SystemColors.Control
        Me.DialogTitleLabel.Location = New System.Drawing.Point(50, 26)
        Me.DialogTitleLabel.Name = "DialogTitleLabel"
        Me.DialogTitleLabel.Size = New System.Drawing.Size(229, 13)
        Me.DialogTitleLabel.TabIndex = 2
        Me.DialogTitleLabel.Text = "Save a copy of an existing Application."
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(69, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.Panel1.Controls.Add(Me.MovePicture)
        Me.Panel1.Controls.Add(Me.DialogTitleLabel)
        Me.Panel1.Controls.Add(Me.SaveAsPicture)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(624, 64)
        Me.Panel1.TabIndex = 26
        '
        'MovePicture
        '
        Me.MovePicture.Image = My.Resources.Resources.move_icon
        Me.MovePicture.Location = New System.Drawing.Point(12, 16)
        Me.MovePicture.Name = "MovePicture"
        Me.MovePicture.Size = New System.Drawing.Size(32, 32)
        Me.MovePicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.MovePicture.TabIndex = 3
        Me.MovePicture.TabStop = False
        '
        'SaveAsPicture
        '
        Me.SaveAsPicture.Image = My.Resources.Resources.SaveAs32x32
        Me.SaveAsPicture.Location = New System.Drawing.Point(12, 16)
        Me.SaveAsPicture.Name = "SaveAsPicture"
        Me.SaveAsPicture.Size = New System.Drawing.Size(32, 32)
        Me.SaveAsPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.SaveAsPicture.TabIndex = 0
        Me.SaveAsPicture.TabStop = False
        '
        'OptionsGroupBox
        '
        Me.OptionsGroupBox.Controls.Add(Me.SaveDataCheckBox)
        Me.OptionsGroupBox.Controls.Add(Me.SaveLogsCheckBox)
        Me.OptionsGroupBox.Controls.Add(Me.SaveScriptCheckBox)
        Me.OptionsGroupBox.Controls.Add(Me.SaveViewsCheckBox)
        Me.OptionsGroupBox.Location = New System.Drawing.Point(18, 3)
        Me.OptionsGroupBox.Name = "OptionsGroupBox"
        Me.OptionsGroupBox.Size = New System.Drawing.Size(594, 59)
        Me.OptionsGroupBox.TabIndex = 23
        Me.OptionsGroupBox.TabStop = False
        Me.OptionsGroupBox.Text = "Options"
        '
        'SaveDataCheckBox
        '
        Me.SaveDataCheckBox.AutoSize = True
        Me.SaveDataCheckBox.CausesValidation = False
        Me.SaveDataCheckBox.Location = New System.Drawing.Point(454, 29)
        Me.SaveDataCheckBox.Name = "SaveDataCheckBox"
        Me.SaveDataCheckBox.Size = New System.Drawing.Size(113, 17)
        Me.SaveDataCheckBox.TabIndex = 5
        Me.SaveDataCheckBox.Text = "Save existing data"
        Me.SaveDataCheckBox.UseVisualStyleBackColor = True
        '
        'SaveLogsCheckBox
        '
        Me.SaveLogsCheckBox.AutoSize = True
        Me.SaveLogsCheckBox.CausesValidation = False
        Me.SaveLogsCheckBox.Location = New System.Drawing.Point(172, 29)
        Me.SaveLogsCheckBox.Name = "SaveLogsCheckBox"
        Me.SaveLogsCheckBox.Size = New System.Drawing.Size(111, 17)
        Me.SaveLogsCheckBox.TabIndex = 3
        Me.SaveLogsCheckBox.Text = "Save existing logs"
        Me.SaveLogsCheckBox.UseVisualStyleBackColor = True
        '
        'SaveScriptCheckBox
        '
        Me.SaveScriptCheckBox.AutoSize = True
        Me.SaveScriptCheckBox.CausesValidation = False
        Me.SaveScriptCheckBox.Location = New System.Drawing.Point(306, 29)
        Me.SaveScriptCheckBox.Name = "SaveScriptCheckBox"
        Me.SaveScriptCheckBox.Size = New System.Drawing.Size(117, 17)
        Me.SaveScriptCheckBox.TabIndex = 4
        Me.SaveScriptCheckBox.Text = "Save existing script"
        Me.SaveScriptCheckBox.UseVisualStyleBackColor = True
        '
        'SaveViewsCheckBox
        '
        Me.SaveViewsCheckBox.AutoSize = True
        Me.SaveViewsCheckBox.CausesValidation = False
        Me.SaveViewsCheckBox.Location = New System.Drawing.Point(19, 29)
        Me.SaveViewsCheckBox.Name = "SaveViewsCheckBox"
        Me.SaveViewsCheckBox.Size = New System.Drawing.Size(119, 17)
        Me.SaveViewsCheckBox.TabIndex = 2
        Me.SaveViewsCheckBox.Text = "Save existing views"
        Me.SaveViewsCheckBox.UseVisualStyleBackColor = True
        '
        'SaveButton
        '
        Me.SaveButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.SaveButton.Location = New System.Drawing.Point(3, 3)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(67, 23)
        Me.SaveButton.TabIndex = 6
        Me.SaveButton.Text = "Save"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.CausesValidation = False
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 7
        Me.Cancel_Button.Text = "Cancel"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.SaveButton, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(469, 13)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 17
        '
        'WarningLabel
        '
        Me.WarningLabel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WarningLabel.ForeColor = System.Drawing.Color.Red
        Me.WarningLabel.Location = New System.Drawing.Point(18, 3)
        Me.WarningLabel.Name = "WarningLabel"
        Me.WarningLabel.Size = New System.Drawing.Size(591, 83)
        Me.WarningLabel.TabIndex = 28
        Me.WarningLabel.Text = "Warning. Copy over existing files."
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.TableLayoutPanel1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 397)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(624, 52)
        Me.Panel2.TabIndex = 32
        '
        'WarningPanel
        '
        Me.WarningPanel.Controls.Add(Me.LinkToConflicts)
        Me.WarningPanel.Controls.Add(Me.WarningLabel)
        Me.WarningPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.WarningPanel.Location = New System.Drawing.Point(0, 284)
        Me.WarningPanel.Name = "WarningPanel"
        Me.WarningPanel.Size = New System.Drawing.Size(624, 113)
        Me.WarningPanel.TabIndex = 40
        Me.WarningPanel.Visible = False
        '
        'LinkToConflicts
        '
        Me.LinkToConflicts.AutoSize = True
        Me.LinkToConflicts.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkToConflicts.Location = New System.Drawing.Point(18, 97)
        Me.LinkToConflicts.Name = "LinkToConflicts"
        Me.LinkToConflicts.Size = New System.Drawing.Size(149, 13)
        Me.LinkToConflicts.TabIndex = 32
        Me.LinkToConflicts.TabStop = True
        Me.LinkToConflicts.Text = "View list of files to be replaced"
        AddHandler Me.LinkToConflicts.LinkClicked, AddressOf Me.LinkLabel1_LinkClicked
        '
        'OptionsPanel
        '
        Me.OptionsPanel.Controls.Add(Me.OptionsGroupBox)
        Me.OptionsPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.OptionsPanel.Location = New System.Drawing.Point(0, 216)
        Me.OptionsPanel.Name = "OptionsPanel"
        Me.OptionsPanel.Size = New System.Drawing.Size(624, 65)
        Me.OptionsPanel.TabIndex = 34
        Me.OptionsPanel.Visible = False
        '
        'PanelInput
        '
        Me.PanelInput.Controls.Add(Me.DestinationTitleTextBox)
        Me.PanelInput.Controls.Add(Me.Label4)
        Me.PanelInput.Controls.Add(Me.SourceFileNameTextBox)
        Me.PanelInput.Controls.Add(Me.BrowseDestinationButton)
        Me.PanelInput.Controls.Add(Me.DestinationFileTextBox)
        Me.PanelInput.Controls.Add(Me.Label2)
        Me.PanelInput.Controls.Add(Me.Label3)
        Me.PanelInput.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelInput.Location = New System.Drawing.Point(0, 64)
        Me.PanelInput.Name = "PanelInput"
        Me.PanelInput.Size = New System.Drawing.Size(624, 152)
        Me.PanelInput.TabIndex = 27
        '
        'DestinationTitleTextBox
        '
        Me.DestinationTitleTextBox.CausesValidation = False
        Me.DestinationTitleTextBox.Location = New System.Drawing.Point(18, 125)
        Me.DestinationTitleTextBox.Name = "DestinationTitleTextBox"
        Me.DestinationTitleTextBox.Size = New System.Drawing.Size(521, 20)
        Me.DestinationTitleTextBox.TabIndex = 36
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(15, 109)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(107, 13)
        Me.Label4.TabIndex = 37
        Me.Label4.Text = "New Application Title"
        '
        'SourceFileNameTextBox
        '
        Me.SourceFileNameTextBox.Location = New System.Drawing.Point(18, 24)
        Me.SourceFileNameTextBox.Name = "SourceFileNameTextBox"
        Me.SourceFileNameTextBox.ReadOnly = True
        Me.SourceFileNameTextBox.Size = New System.Drawing.Size(591, 20)
        Me.SourceFileNameTextBox.TabIndex = 35
        '
        'BrowseDestinationButton
        '
        Me.BrowseDestinationButton.CausesValidation = False
        Me.BrowseDestinationButton.Location = New System.Drawing.Point(542, 74)
        Me.BrowseDestinationButton.Name = "BrowseDestinationButton"
        Me.BrowseDestinationButton.Size = New System.Drawing.Size(67, 23)
        Me.BrowseDestinationButton.TabIndex = 32
        Me.BrowseDestinationButton.Text = "Browse"
        Me.BrowseDestinationButton.UseVisualStyleBackColor = True
        '
        'DestinationFileTextBox
        '
        Me.DestinationFileTextBox.CausesValidation = False
        Me.DestinationFileTextBox.Location = New System.Drawing.Point(18, 76)
        Me.DestinationFileTextBox.Name = "DestinationFileTextBox"
        Me.DestinationFileTextBox.Size = New System.Drawing.Size(521, 20)
        Me.DestinationFileTextBox.TabIndex = 31
        AddHandler Me.DestinationFileTextBox.TextChanged, AddressOf Me.DestinationFileTextBox_TextChanged
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(122, 13)
        Me.Label2.TabIndex = 33
        Me.Label2.Text = "Existing Application path"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(15, 60)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(108, 13)
        Me.Label3.TabIndex = 34
        Me.Label3.Text = "New Application path"
        '
        'SaveApplicationAsDialog
        '
        Me.AcceptButton = Me.SaveButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(624, 449)
        Me.Controls.Add(Me.WarningPanel)
        Me.Controls.Add(Me.OptionsPanel)
        Me.Controls.Add(Me.PanelInput)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(640, 325)
        Me.Name = "SaveApplicationAsDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Save Application As..."
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.MovePicture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SaveAsPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OptionsGroupBox.ResumeLayout(False)
        Me.OptionsGroupBox.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.WarningPanel.ResumeLayout(False)
        Me.WarningPanel.PerformLayout()
        Me.OptionsPanel.ResumeLayout(False)
        Me.PanelInput.ResumeLayout(False)
        Me.PanelInput.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DialogTitleLabel As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents SaveAsPicture As PictureBox
    Friend WithEvents OptionsGroupBox As GroupBox
    Friend WithEvents SaveDataCheckBox As CheckBox
    Friend WithEvents SaveLogsCheckBox As CheckBox
    Friend WithEvents SaveScriptCheckBox As CheckBox
    Friend WithEvents SaveViewsCheckBox As CheckBox
    Friend WithEvents SaveButton As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents WarningLabel As Label
    Friend WithEvents MovePicture As PictureBox
    Friend WithEvents Panel2 As Panel
    Friend WithEvents WarningPanel As Panel
    Friend WithEvents OptionsPanel As Panel
    Friend WithEvents PanelInput As Panel
    Friend WithEvents DestinationTitleTextBox As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents SourceFileNameTextBox As TextBox
    Friend WithEvents BrowseDestinationButton As Button
    Friend WithEvents DestinationFileTextBox As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents LinkToConflicts As LinkLabel
End Class
