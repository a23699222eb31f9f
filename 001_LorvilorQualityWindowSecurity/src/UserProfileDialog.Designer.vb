<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UserProfileDialog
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
    Me.UserNameTextBox = New System.Windows.Forms.TextBox()
    Me.FullNameTextBox = New System.Windows.Forms.TextBox()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.LogonDomainTextBox = New System.Windows.Forms.TextBox()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.Grid = New System.Windows.Forms.DataGridView()
    Me.UserPermissionsColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
    Me.AllowRolePermissionColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn()
    Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
    CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(12, 21)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(61, 13)
    Me.Label1.TabIndex = 1
    Me.Label1.Text = "User name:"
    '
    'UserNameTextBox
    '
    Me.UserNameTextBox.Location = New System.Drawing.Point(105, 18)
    Me.UserNameTextBox.Name = "UserNameTextBox"
    Me.UserNameTextBox.ReadOnly = True
    Me.UserNameTextBox.Size = New System.Drawing.Size(315, 20)
    Me.UserNameTextBox.TabIndex = 2
    '
    'FullNameTextBox
    '
    Me.FullNameTextBox.Location = New System.Drawing.Point(105, 56)
    Me.FullNameTextBox.Name = "FullNameTextBox"
    Me.FullNameTextBox.ReadOnly = True
    Me.FullNameTextBox.Size = New System.Drawing.Size(315, 20)
    Me.FullNameTextBox.TabIndex = 4
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Location = New System.Drawing.Point(12, 59)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(55, 13)
    Me.Label2.TabIndex = 3
    Me.Label2.Text = "Full name:"
    '
    'LogonDomainTextBox
    '
    Me.LogonDomainTextBox.Location = New System.Drawing.Point(105, 94)
    Me.LogonDomainTextBox.Name = "LogonDomainTextBox"
    Me.LogonDomainTextBox.ReadOnly = True
    Me.LogonDomainTextBox.Size = New System.Drawing.Size(315, 20)
    Me.LogonDomainTextBox.TabIndex = 6
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.Location = New System.Drawing.Point(12, 97)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(77, 13)
    Me.Label3.TabIndex = 5
    Me.Label3.Text = "Logon domain:"
    '
    'Label4
    '
    Me.Label4.AutoSize = True
    Me.Label4.Location = New System.Drawing.Point(12, 137)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(116, 13)
    Me.Label4.TabIndex = 8
    Me.Label4.Text = "Roles and Permissions:"
    '
    'Grid
    '
    Me.Grid.AllowUserToAddRows = False
    Me.Grid.AllowUserToDeleteRows = False
    Me.Grid.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
    Me.Grid.ColumnHeadersVisible = False
    Me.Grid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.UserPermissionsColumn, Me.AllowRolePermissionColumn})
    Me.Grid.Location = New System.Drawing.Point(12, 153)
    Me.Grid.Name = "Grid"
    Me.Grid.ReadOnly = True
    Me.Grid.RowHeadersVisible = False
    Me.Grid.Size = New System.Drawing.Size(408, 255)
    Me.Grid.TabIndex = 9
    '
    'UserPermissionsColumn
    '
    Me.UserPermissionsColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
    Me.UserPermissionsColumn.DataPropertyName = "Text"
    Me.UserPermissionsColumn.HeaderText = "Roles and Permissions"
    Me.UserPermissionsColumn.Name = "UserPermissionsColumn"
    Me.UserPermissionsColumn.ReadOnly = True
    '
    'AllowRolePermissionColumn
    '
    Me.AllowRolePermissionColumn.DataPropertyName = "Value"
    Me.AllowRolePermissionColumn.HeaderText = "Allow"
    Me.AllowRolePermissionColumn.Name = "AllowRolePermissionColumn"
    Me.AllowRolePermissionColumn.ReadOnly = True
    '
    'DataGridViewTextBoxColumn1
    '
    Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
    Me.DataGridViewTextBoxColumn1.DataPropertyName = "Text"
    Me.DataGridViewTextBoxColumn1.HeaderText = "Roles and Permissions"
    Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
    '
    'UserProfileDialog
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(435, 420)
    Me.Controls.Add(Me.Grid)
    Me.Controls.Add(Me.Label4)
    Me.Controls.Add(Me.LogonDomainTextBox)
    Me.Controls.Add(Me.Label3)
    Me.Controls.Add(Me.FullNameTextBox)
    Me.Controls.Add(Me.Label2)
    Me.Controls.Add(Me.UserNameTextBox)
    Me.Controls.Add(Me.Label1)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "UserProfileDialog"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "User Profile"
    CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents UserNameTextBox As System.Windows.Forms.TextBox
	Friend WithEvents FullNameTextBox As System.Windows.Forms.TextBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents LogonDomainTextBox As System.Windows.Forms.TextBox
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents Label4 As System.Windows.Forms.Label
  Friend WithEvents Grid As System.Windows.Forms.DataGridView
  Friend WithEvents UserPermissionsColumn As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents AllowRolePermissionColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
  Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
