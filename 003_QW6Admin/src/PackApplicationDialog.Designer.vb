<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PackApplicationDialog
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
        TableLayoutPanel1 = New TableLayoutPanel()
        OK_Button = New Button()
        Cancel_Button = New Button()
        BrowseDestinationButton = New Button()
        DestinationTextBox = New TextBox()
        Label3 = New Label()
        BrowseSourceButton = New Button()
        Label4 = New Label()
        Panel1 = New Panel()
        Label1 = New Label()
        PictureBox1 = New PictureBox()
        SourceApplicationComboBox = New ComboBox()
        TableLayoutPanel1.SuspendLayout()
        Panel1.SuspendLayout()
        CType(PictureBox1, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' TableLayoutPanel1
        ' 
        TableLayoutPanel1.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        TableLayoutPanel1.ColumnCount = 2
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        TableLayoutPanel1.Controls.Add(OK_Button, 0, 0)
        TableLayoutPanel1.Controls.Add(Cancel_Button, 1, 0)
        TableLayoutPanel1.Location = New Point(466, 240)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        TableLayoutPanel1.RowCount = 1
        TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Percent, 50F))
        TableLayoutPanel1.Size = New Size(146, 29)
        TableLayoutPanel1.TabIndex = 0
        ' 
        ' OK_Button
        ' 
        OK_Button.Anchor = AnchorStyles.None
        OK_Button.CausesValidation = False
        OK_Button.Location = New Point(3, 3)
        OK_Button.Name = "OK_Button"
        OK_Button.Size = New Size(67, 23)
        OK_Button.TabIndex = 4
        OK_Button.Text = "OK"
        ' 
        ' Cancel_Button
        ' 
        Cancel_Button.Anchor = AnchorStyles.None
        Cancel_Button.CausesValidation = False
        Cancel_Button.DialogResult = DialogResult.Cancel
        Cancel_Button.Location = New Point(76, 3)
        Cancel_Button.Name = "Cancel_Button"
        Cancel_Button.Size = New Size(67, 23)
        Cancel_Button.TabIndex = 5
        Cancel_Button.Text = "Cancel"
        ' 
        ' BrowseDestinationButton
        ' 
        BrowseDestinationButton.CausesValidation = False
        BrowseDestinationButton.Location = New Point(542, 163)
        BrowseDestinationButton.Name = "BrowseDestinationButton"
        BrowseDestinationButton.Size = New Size(67, 23)
        BrowseDestinationButton.TabIndex = 3
        BrowseDestinationButton.Text = "Browse"
        BrowseDestinationButton.UseVisualStyleBackColor = True
        ' 
        ' DestinationTextBox
        ' 
        DestinationTextBox.CausesValidation = False
        DestinationTextBox.Location = New Point(12, 165)
        DestinationTextBox.Name = "DestinationTextBox"
        DestinationTextBox.Size = New Size(524, 20)
        DestinationTextBox.TabIndex = 2
        ' 
        ' Label3
        ' 
        Label3.AutoSize = True
        Label3.Location = New Point(12, 149)
        Label3.Name = "Label3"
        Label3.Size = New Size(125, 13)
        Label3.TabIndex = 11
        Label3.Text = "Destination Package File"
        ' 
        ' BrowseSourceButton
        ' 
        BrowseSourceButton.CausesValidation = False
        BrowseSourceButton.Location = New Point(542, 111)
        BrowseSourceButton.Name = "BrowseSourceButton"
        BrowseSourceButton.Size = New Size(67, 23)
        BrowseSourceButton.TabIndex = 1
        BrowseSourceButton.Text = "Browse"
        BrowseSourceButton.UseVisualStyleBackColor = True
        ' 
        ' Label4
        ' 
        Label4.AutoSize = True
        Label4.Location = New Point(11, 95)
        Label4.Name = "Label4"
        Label4.Size = New Size(96, 13)
        Label4.TabIndex = 8
        Label4.Text = "Source Application"
        ' 
        ' Panel1
        ' 
        Panel1.BackColor = Color.FromArgb(CByte(69), CByte(116), CByte(180))
        Panel1.Controls.Add(Label1)
        Panel1.Controls.Add(PictureBox1)
        Panel1.Dock = DockStyle.Top
        Panel1.ForeColor = SystemColors.Control
        Panel1.Location = New Point(0, 0)
        Panel1.Name = "Panel1"
        Panel1.Size = New Size(624, 64)
        Panel1.TabIndex = 14
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label1.Location = New Point(50, 26)
        Label1.Name = "Label1"
        Label1.Size = New Size(263, 13)
        Label1.TabIndex = 2
        Label1.Text = "Package an Application into a ZIP container."
        ' 
        ' PictureBox1
        ' 
        PictureBox1.Image = My.Resources.Resources.PackageNew32x32
        PictureBox1.Location = New Point(12, 16)
        PictureBox1.Name = "PictureBox1"
        PictureBox1.Size = New Size(32, 32)
        PictureBox1.SizeMode = PictureBoxSizeMode.AutoSize
        PictureBox1.TabIndex = 0
        PictureBox1.TabStop = False
        ' 
        ' SourceApplicationComboBox
        ' 
        SourceApplicationComboBox.FormattingEnabled = True
        SourceApplicationComboBox.Location = New Point(12, 111)
        SourceApplicationComboBox.Name = "SourceApplicationComboBox"
        SourceApplicationComboBox.Size = New Size(524, 21)
        SourceApplicationComboBox.TabIndex = 0
        ' 
        ' PackApplicationDialog
        ' 
        AcceptButton = OK_Button
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        CancelButton = Cancel_Button
        ClientSize = New Size(624, 281)
        Controls.Add(SourceApplicationComboBox)
        Controls.Add(Panel1)
        Controls.Add(BrowseDestinationButton)
        Controls.Add(DestinationTextBox)
        Controls.Add(Label3)
        Controls.Add(BrowseSourceButton)
        Controls.Add(Label4)
        Controls.Add(TableLayoutPanel1)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "PackApplicationDialog"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "Package Application"
        TableLayoutPanel1.ResumeLayout(False)
        Panel1.ResumeLayout(False)
        Panel1.PerformLayout()
        CType(PictureBox1, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents BrowseDestinationButton As System.Windows.Forms.Button
    Friend WithEvents DestinationTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents BrowseSourceButton As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents SourceApplicationComboBox As ComboBox
End Class
