<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CloneApplicationDialog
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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BrowseSourceButton = New System.Windows.Forms.Button()
        Me.BrowseDestinationButton = New System.Windows.Forms.Button()
        Me.DestinationTextBox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CloneDataCheckBox = New System.Windows.Forms.CheckBox()
        Me.CloneLogsCheckBox = New System.Windows.Forms.CheckBox()
        Me.CloneScriptCheckBox = New System.Windows.Forms.CheckBox()
        Me.CloneViewsCheckBox = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TitleTextBox = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.SourceApplicationComboBox = New System.Windows.Forms.ComboBox()
        Me.WarningLabel = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(450, 400)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(162, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 23)
        Me.OK_Button.TabIndex = 9
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.CausesValidation = False
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(84, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.TabIndex = 10
        Me.Cancel_Button.Text = "Cancel"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 93)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(122, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Existing Application path"
        '
        'BrowseSourceButton
        '
        Me.BrowseSourceButton.CausesValidation = False
        Me.BrowseSourceButton.Location = New System.Drawing.Point(534, 107)
        Me.BrowseSourceButton.Name = "BrowseSourceButton"
        Me.BrowseSourceButton.Size = New System.Drawing.Size(75, 23)
        Me.BrowseSourceButton.TabIndex = 1
        Me.BrowseSourceButton.Text = "Browse"
        Me.BrowseSourceButton.UseVisualStyleBackColor = True
        '
        'BrowseDestinationButton
        '
        Me.BrowseDestinationButton.CausesValidation = False
        Me.BrowseDestinationButton.Location = New System.Drawing.Point(534, 159)
        Me.BrowseDestinationButton.Name = "BrowseDestinationButton"
        Me.BrowseDestinationButton.Size = New System.Drawing.Size(75, 23)
        Me.BrowseDestinationButton.TabIndex = 3
        Me.BrowseDestinationButton.Text = "Browse"
        Me.BrowseDestinationButton.UseVisualStyleBackColor = True
        '
        'DestinationTextBox
        '
        Me.DestinationTextBox.CausesValidation = False
        Me.DestinationTextBox.Location = New System.Drawing.Point(15, 161)
        Me.DestinationTextBox.Name = "DestinationTextBox"
        Me.DestinationTextBox.Size = New System.Drawing.Size(509, 20)
        Me.DestinationTextBox.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 145)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(108, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "New Application path"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CloneDataCheckBox)
        Me.GroupBox1.Controls.Add(Me.CloneLogsCheckBox)
        Me.GroupBox1.Controls.Add(Me.CloneScriptCheckBox)
        Me.GroupBox1.Controls.Add(Me.CloneViewsCheckBox)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 249)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(509, 86)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Options"
        '
        'CloneDataCheckBox
        '
        Me.CloneDataCheckBox.AutoSize = True
        Me.CloneDataCheckBox.CausesValidation = False
        Me.CloneDataCheckBox.Location = New System.Drawing.Point(172, 52)
        Me.CloneDataCheckBox.Name = "CloneDataCheckBox"
        Me.CloneDataCheckBox.Size = New System.Drawing.Size(115, 17)
        Me.CloneDataCheckBox.TabIndex = 8
        Me.CloneDataCheckBox.Text = "Clone existing data"
        Me.CloneDataCheckBox.UseVisualStyleBackColor = True
        '
        'CloneLogsCheckBox
        '
        Me.CloneLogsCheckBox.AutoSize = True
        Me.CloneLogsCheckBox.CausesValidation = False
        Me.CloneLogsCheckBox.Location = New System.Drawing.Point(172, 29)
        Me.CloneLogsCheckBox.Name = "CloneLogsCheckBox"
        Me.CloneLogsCheckBox.Size = New System.Drawing.Size(113, 17)
        Me.CloneLogsCheckBox.TabIndex = 6
        Me.CloneLogsCheckBox.Text = "Clone existing logs"
        Me.CloneLogsCheckBox.UseVisualStyleBackColor = True
        '
        'CloneScriptCheckBox
        '
        Me.CloneScriptCheckBox.AutoSize = True
        Me.CloneScriptCheckBox.CausesValidation = False
        Me.CloneScriptCheckBox.Location = New System.Drawing.Point(19, 52)
        Me.CloneScriptCheckBox.Name = "CloneScriptCheckBox"
        Me.CloneScriptCheckBox.Size = New System.Drawing.Size(119, 17)
        Me.CloneScriptCheckBox.TabIndex = 7
        Me.CloneScriptCheckBox.Text = "Clone existing script"
        Me.CloneScriptCheckBox.UseVisualStyleBackColor = True
        '
        'CloneViewsCheckBox
        '
        Me.CloneViewsCheckBox.AutoSize = True
        Me.CloneViewsCheckBox.CausesValidation = False
        Me.CloneViewsCheckBox.Location = New System.Drawing.Point(19, 29)
        Me.CloneViewsCheckBox.Name = "CloneViewsCheckBox"
        Me.CloneViewsCheckBox.Size = New System.Drawing.Size(121, 17)
        Me.CloneViewsCheckBox.TabIndex = 5
        Me.CloneViewsCheckBox.Text = "Clone existing views"
        Me.CloneViewsCheckBox.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 197)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(103, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "New Application title"
        '
        'TitleTextBox
        '
        Me.TitleTextBox.Location = New System.Drawing.Point(15, 213)
        Me.TitleTextBox.Name = "TitleTextBox"
        Me.TitleTextBox.Size = New System.Drawing.Size(509, 20)
        Me.TitleTextBox.TabIndex = 4
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(69, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(624, 64)
        Me.Panel1.TabIndex = 15
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.Control
        Me.Label1.Location = New System.Drawing.Point(50, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(237, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Create a copy of an existing Application."
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.CloneApplication32x32
        Me.PictureBox1.Location = New System.Drawing.Point(12, 16)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'SourceApplicationComboBox
        '
        Me.SourceApplicationComboBox.FormattingEnabled = True
        Me.SourceApplicationComboBox.Location = New System.Drawing.Point(15, 109)
        Me.SourceApplicationComboBox.Name = "SourceApplicationComboBox"
        Me.SourceApplicationComboBox.Size = New System.Drawing.Size(509, 21)
        Me.SourceApplicationComboBox.TabIndex = 0
        '
        'WarningLabel
        '
        Me.WarningLabel.ForeColor = System.Drawing.Color.Red
        Me.WarningLabel.Location = New System.Drawing.Point(15, 349)
        Me.WarningLabel.Name = "WarningLabel"
        Me.WarningLabel.Size = New System.Drawing.Size(437, 49)
        Me.WarningLabel.TabIndex = 29
        Me.WarningLabel.Text = "Label4"
        '
        'CloneApplicationDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(624, 441)
        Me.Controls.Add(Me.WarningLabel)
        Me.Controls.Add(Me.SourceApplicationComboBox)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.TitleTextBox)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.BrowseDestinationButton)
        Me.Controls.Add(Me.DestinationTextBox)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.BrowseSourceButton)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CloneApplicationDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Clone Application"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BrowseSourceButton As System.Windows.Forms.Button
    Friend WithEvents BrowseDestinationButton As System.Windows.Forms.Button
    Friend WithEvents DestinationTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CloneDataCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents CloneLogsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents CloneScriptCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents CloneViewsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TitleTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents SourceApplicationComboBox As ComboBox
    Friend WithEvents WarningLabel As System.Windows.Forms.Label
End Class
