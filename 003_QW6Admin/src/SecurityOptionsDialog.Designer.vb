<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SecurityOptionsDialog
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
        Me.AuthWindowsCheckBox = New System.Windows.Forms.CheckBox()
        Me.AuthStartupCheckBox = New System.Windows.Forms.CheckBox()
        Me.AllowPreviouvValueCheckBox = New System.Windows.Forms.CheckBox()
        Me.AllowAdminOverrideProtectedFieldsCheckBox = New System.Windows.Forms.CheckBox()
        Me.Optimize_Button = New System.Windows.Forms.Button()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(323, 312)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(170, 42)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(78, 35)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(88, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(78, 35)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'AuthWindowsCheckBox
        '
        Me.AuthWindowsCheckBox.AutoSize = True
        Me.AuthWindowsCheckBox.Location = New System.Drawing.Point(28, 28)
        Me.AuthWindowsCheckBox.Name = "AuthWindowsCheckBox"
        Me.AuthWindowsCheckBox.Size = New System.Drawing.Size(254, 19)
        Me.AuthWindowsCheckBox.TabIndex = 1
        Me.AuthWindowsCheckBox.Text = "Enable Windows Authentication by default."
        Me.AuthWindowsCheckBox.UseVisualStyleBackColor = True
        '
        'AuthStartupCheckBox
        '
        Me.AuthStartupCheckBox.AutoSize = True
        Me.AuthStartupCheckBox.Location = New System.Drawing.Point(28, 55)
        Me.AuthStartupCheckBox.Name = "AuthStartupCheckBox"
        Me.AuthStartupCheckBox.Size = New System.Drawing.Size(217, 19)
        Me.AuthStartupCheckBox.TabIndex = 2
        Me.AuthStartupCheckBox.Text = "Always authenticate user on startup."
        Me.AuthStartupCheckBox.UseVisualStyleBackColor = True
        '
        'AllowPreviouvValueCheckBox
        '
        Me.AllowPreviouvValueCheckBox.AutoSize = True
        Me.AllowPreviouvValueCheckBox.Location = New System.Drawing.Point(28, 82)
        Me.AllowPreviouvValueCheckBox.Name = "AllowPreviouvValueCheckBox"
        Me.AllowPreviouvValueCheckBox.Size = New System.Drawing.Size(226, 19)
        Me.AllowPreviouvValueCheckBox.TabIndex = 3
        Me.AllowPreviouvValueCheckBox.Text = "Allow F9 Previous Value on data entry."
        Me.AllowPreviouvValueCheckBox.UseVisualStyleBackColor = True
        '
        'AllowAdminOverrideProtectedFieldsCheckBox
        '
        Me.AllowAdminOverrideProtectedFieldsCheckBox.AutoSize = True
        Me.AllowAdminOverrideProtectedFieldsCheckBox.Location = New System.Drawing.Point(28, 109)
        Me.AllowAdminOverrideProtectedFieldsCheckBox.Name = "AllowAdminOverrideProtectedFieldsCheckBox"
        Me.AllowAdminOverrideProtectedFieldsCheckBox.Size = New System.Drawing.Size(281, 19)
        Me.AllowAdminOverrideProtectedFieldsCheckBox.TabIndex = 4
        Me.AllowAdminOverrideProtectedFieldsCheckBox.Text = "Allow authorized users to override ""Protected Variables"""
        Me.AllowAdminOverrideProtectedFieldsCheckBox.UseVisualStyleBackColor = True
        '
        'Optimize_Button
        '
        Me.Optimize_Button.Location = New System.Drawing.Point(28, 308)
        Me.Optimize_Button.Name = "Optimize_Button"
        Me.Optimize_Button.Size = New System.Drawing.Size(182, 42)
        Me.Optimize_Button.TabIndex = 5
        Me.Optimize_Button.Text = "Optimize Security Database"
        Me.Optimize_Button.UseVisualStyleBackColor = True
        AddHandler Me.Optimize_Button.Click, AddressOf Me.Optimize_Button_Click
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabel.ForeColor = System.Drawing.Color.Green
        Me.StatusLabel.Location = New System.Drawing.Point(28, 269)
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(138, 21)
        Me.StatusLabel.TabIndex = 5
        Me.StatusLabel.Text = "Operation Status"
        Me.StatusLabel.Visible = False
        '
        'SecurityOptionsDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(507, 363)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Optimize_Button)
        Me.Controls.Add(Me.AllowAdminOverrideProtectedFieldsCheckBox)
        Me.Controls.Add(Me.AllowPreviouvValueCheckBox)
        Me.Controls.Add(Me.AuthStartupCheckBox)
        Me.Controls.Add(Me.AuthWindowsCheckBox)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SecurityOptionsDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Security Options"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents AuthWindowsCheckBox As CheckBox
    Friend WithEvents AuthStartupCheckBox As CheckBox
    Friend WithEvents AllowPreviouvValueCheckBox As CheckBox
    Friend WithEvents AllowAdminOverrideProtectedFieldsCheckBox As CheckBox
    Friend WithEvents Optimize_Button As Button
    Friend WithEvents StatusLabel As Label
End Class
