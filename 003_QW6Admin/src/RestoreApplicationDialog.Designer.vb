<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RestoreApplicationDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.RestoreButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.BrowseDestinationButton = New System.Windows.Forms.Button()
        Me.DestinationTextBox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BrowseSourceButton = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.RestoreSelectedCheckBox = New System.Windows.Forms.CheckBox()
        Me.SourceTextBox = New System.Windows.Forms.TextBox()
        Me.ArchiveFilesListView = New System.Windows.Forms.ListView()
        Me.PartNameColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SelectAllButton = New System.Windows.Forms.Button()
        Me.SelectNoneButton = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.RestoreButton, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.CloseButton, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(466, 400)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 16
        '
        'RestoreButton
        '
        Me.RestoreButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.RestoreButton.CausesValidation = False
        Me.RestoreButton.Location = New System.Drawing.Point(3, 3)
        Me.RestoreButton.Name = "RestoreButton"
        Me.RestoreButton.Size = New System.Drawing.Size(67, 23)
        Me.RestoreButton.TabIndex = 6
        Me.RestoreButton.Text = "Restore"
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CloseButton.CausesValidation = False
        Me.CloseButton.Location = New System.Drawing.Point(76, 3)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(67, 23)
        Me.CloseButton.TabIndex = 7
        Me.CloseButton.Text = "Close"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(69, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.ForeColor = System.Drawing.SystemColors.Control
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(624, 64)
        Me.Panel1.TabIndex = 22
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(50, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(289, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Restore an Application from an archive container."
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.QW6Admin.My.Resources.Resources.ArchiveRestore32x32
        Me.PictureBox1.Location = New System.Drawing.Point(12, 16)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'BrowseDestinationButton
        '
        Me.BrowseDestinationButton.CausesValidation = False
        Me.BrowseDestinationButton.Location = New System.Drawing.Point(531, 165)
        Me.BrowseDestinationButton.Name = "BrowseDestinationButton"
        Me.BrowseDestinationButton.Size = New System.Drawing.Size(78, 23)
        Me.BrowseDestinationButton.TabIndex = 3
        Me.BrowseDestinationButton.Text = "Browse"
        Me.BrowseDestinationButton.UseVisualStyleBackColor = True
        '
        'DestinationTextBox
        '
        Me.DestinationTextBox.CausesValidation = False
        Me.DestinationTextBox.Location = New System.Drawing.Point(17, 165)
        Me.DestinationTextBox.Name = "DestinationTextBox"
        Me.DestinationTextBox.Size = New System.Drawing.Size(508, 20)
        Me.DestinationTextBox.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 149)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(103, 13)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "Restore archive to..."
        '
        'BrowseSourceButton
        '
        Me.BrowseSourceButton.CausesValidation = False
        Me.BrowseSourceButton.Location = New System.Drawing.Point(531, 109)
        Me.BrowseSourceButton.Name = "BrowseSourceButton"
        Me.BrowseSourceButton.Size = New System.Drawing.Size(78, 23)
        Me.BrowseSourceButton.TabIndex = 1
        Me.BrowseSourceButton.Text = "Browse"
        Me.BrowseSourceButton.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 95)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(88, 13)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "Archive file name"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 209)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(136, 13)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "Files to restore from archive"
        '
        'RestoreSelectedCheckBox
        '
        Me.RestoreSelectedCheckBox.AutoSize = True
        Me.RestoreSelectedCheckBox.Checked = True
        Me.RestoreSelectedCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.RestoreSelectedCheckBox.Location = New System.Drawing.Point(17, 402)
        Me.RestoreSelectedCheckBox.Name = "RestoreSelectedCheckBox"
        Me.RestoreSelectedCheckBox.Size = New System.Drawing.Size(214, 17)
        Me.RestoreSelectedCheckBox.TabIndex = 5
        Me.RestoreSelectedCheckBox.Text = "Restore only the selected files in the list."
        Me.RestoreSelectedCheckBox.UseVisualStyleBackColor = True
        '
        'SourceTextBox
        '
        Me.SourceTextBox.CausesValidation = False
        Me.SourceTextBox.Location = New System.Drawing.Point(17, 111)
        Me.SourceTextBox.Name = "SourceTextBox"
        Me.SourceTextBox.Size = New System.Drawing.Size(508, 20)
        Me.SourceTextBox.TabIndex = 0
        '
        'ArchiveFilesListView
        '
        Me.ArchiveFilesListView.CheckBoxes = True
        Me.ArchiveFilesListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.PartNameColumnHeader})
        Me.ArchiveFilesListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ArchiveFilesListView.HideSelection = False
        Me.ArchiveFilesListView.Location = New System.Drawing.Point(17, 225)
        Me.ArchiveFilesListView.Name = "ArchiveFilesListView"
        Me.ArchiveFilesListView.Size = New System.Drawing.Size(508, 164)
        Me.ArchiveFilesListView.TabIndex = 4
        Me.ArchiveFilesListView.UseCompatibleStateImageBehavior = False
        Me.ArchiveFilesListView.View = System.Windows.Forms.View.Details
        '
        'PartNameColumnHeader
        '
        Me.PartNameColumnHeader.Text = "Name"
        Me.PartNameColumnHeader.Width = 466
        '
        'SelectAllButton
        '
        Me.SelectAllButton.Location = New System.Drawing.Point(531, 225)
        Me.SelectAllButton.Name = "SelectAllButton"
        Me.SelectAllButton.Size = New System.Drawing.Size(78, 23)
        Me.SelectAllButton.TabIndex = 25
        Me.SelectAllButton.Text = "Select All"
        Me.SelectAllButton.UseVisualStyleBackColor = True
        '
        'SelectNoneButton
        '
        Me.SelectNoneButton.Location = New System.Drawing.Point(531, 254)
        Me.SelectNoneButton.Name = "SelectNoneButton"
        Me.SelectNoneButton.Size = New System.Drawing.Size(78, 23)
        Me.SelectNoneButton.TabIndex = 26
        Me.SelectNoneButton.Text = "Select None"
        Me.SelectNoneButton.UseVisualStyleBackColor = True
        '
        'RestoreApplicationDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(624, 441)
        Me.Controls.Add(Me.SelectNoneButton)
        Me.Controls.Add(Me.SelectAllButton)
        Me.Controls.Add(Me.ArchiveFilesListView)
        Me.Controls.Add(Me.SourceTextBox)
        Me.Controls.Add(Me.RestoreSelectedCheckBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.BrowseDestinationButton)
        Me.Controls.Add(Me.DestinationTextBox)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.BrowseSourceButton)
        Me.Controls.Add(Me.Label4)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RestoreApplicationDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Restore Application"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents RestoreButton As Button
    Friend WithEvents CloseButton As Button
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents BrowseDestinationButton As Button
    Friend WithEvents DestinationTextBox As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents BrowseSourceButton As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents RestoreSelectedCheckBox As CheckBox
    Friend WithEvents SourceTextBox As TextBox
    Friend WithEvents ArchiveFilesListView As ListView
    Friend WithEvents PartNameColumnHeader As ColumnHeader
    Friend WithEvents SelectAllButton As Button
    Friend WithEvents SelectNoneButton As Button
End Class
