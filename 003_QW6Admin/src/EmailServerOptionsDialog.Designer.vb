<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class EmailServerOptionsDialog
    Inherits Syncfusion.WinForms.Controls.SfForm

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EmailServerOptionsDialog))
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cbIgnoreCertErrors = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtPort = New System.Windows.Forms.MaskedTextBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.cbNoCredentials = New System.Windows.Forms.CheckBox()
        Me.cbEnabled = New System.Windows.Forms.CheckBox()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlControls = New System.Windows.Forms.Panel()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker2 = New System.ComponentModel.BackgroundWorker()
        Me.tbPages = New System.Windows.Forms.TabControl()
        Me.tbpageMailServerSettings = New System.Windows.Forms.TabPage()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtDefaultFrom = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tbpageTestConfiguration = New System.Windows.Forms.TabPage()
        Me.btnSend = New System.Windows.Forms.Button()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.txtTestText = New System.Windows.Forms.TextBox()
        Me.txtTestSubject = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtTestTo = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.lblTestServerAddress = New System.Windows.Forms.Label()
        Me.lblTestPort = New System.Windows.Forms.Label()
        Me.lblTestUserName = New System.Windows.Forms.Label()
        Me.lblTestDefaultFrom = New System.Windows.Forms.Label()
        Me.lblTestIgnoreCerts = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.pnlPage = New System.Windows.Forms.Panel()
        Me.pnlMenu = New System.Windows.Forms.Panel()
        Me.tsMenu = New System.Windows.Forms.ToolStrip()
        Me.tsbEmailServerSettings = New System.Windows.Forms.ToolStripButton()
        Me.tsbTestConfiguration = New System.Windows.Forms.ToolStripButton()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.pnlControls.SuspendLayout()
        Me.tbPages.SuspendLayout()
        Me.tbpageMailServerSettings.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.tbpageTestConfiguration.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.pnlPage.SuspendLayout()
        Me.pnlMenu.SuspendLayout()
        Me.tsMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(534, 19)
        Me.btnSave.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(100, 35)
        Me.btnSave.TabIndex = 0
        Me.btnSave.Text = "Apply"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(642, 19)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 35)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Close"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.cbIgnoreCertErrors, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtAddress, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.txtPort, 0, 4)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(20, 172)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(681, 185)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'cbIgnoreCertErrors
        '
        Me.cbIgnoreCertErrors.AutoSize = True
        Me.cbIgnoreCertErrors.Location = New System.Drawing.Point(3, 3)
        Me.cbIgnoreCertErrors.Name = "cbIgnoreCertErrors"
        Me.cbIgnoreCertErrors.Size = New System.Drawing.Size(183, 24)
        Me.cbIgnoreCertErrors.TabIndex = 12
        Me.cbIgnoreCertErrors.Text = "Ignore certificate errors"
        Me.cbIgnoreCertErrors.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(4, 45)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(112, 20)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Server Address"
        '
        'txtAddress
        '
        Me.txtAddress.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtAddress.Location = New System.Drawing.Point(4, 79)
        Me.txtAddress.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(668, 27)
        Me.txtAddress.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(4, 119)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(37, 20)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Port"
        '
        'txtPort
        '
        Me.txtPort.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtPort.Location = New System.Drawing.Point(4, 153)
        Me.txtPort.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtPort.Mask = "0000"
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(75, 27)
        Me.txtPort.TabIndex = 1
        '
        'txtPassword
        '
        Me.txtPassword.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtPassword.Location = New System.Drawing.Point(4, 145)
        Me.txtPassword.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(301, 27)
        Me.txtPassword.TabIndex = 3
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'lblPassword
        '
        Me.lblPassword.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold)
        Me.lblPassword.Location = New System.Drawing.Point(4, 112)
        Me.lblPassword.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(73, 20)
        Me.lblPassword.TabIndex = 7
        Me.lblPassword.Text = "Password"
        '
        'txtUserName
        '
        Me.txtUserName.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtUserName.Location = New System.Drawing.Point(4, 75)
        Me.txtUserName.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(301, 27)
        Me.txtUserName.TabIndex = 2
        '
        'lblUserName
        '
        Me.lblUserName.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblUserName.AutoSize = True
        Me.lblUserName.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold)
        Me.lblUserName.Location = New System.Drawing.Point(4, 42)
        Me.lblUserName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(85, 20)
        Me.lblUserName.TabIndex = 5
        Me.lblUserName.Text = "User Name"
        '
        'cbNoCredentials
        '
        Me.cbNoCredentials.AutoSize = True
        Me.cbNoCredentials.Location = New System.Drawing.Point(3, 3)
        Me.cbNoCredentials.Name = "cbNoCredentials"
        Me.cbNoCredentials.Size = New System.Drawing.Size(297, 24)
        Me.cbNoCredentials.TabIndex = 13
        Me.cbNoCredentials.Text = "SMTP server does not require credentials"
        Me.cbNoCredentials.UseVisualStyleBackColor = True
        '
        'cbEnabled
        '
        Me.cbEnabled.AutoSize = True
        Me.cbEnabled.Location = New System.Drawing.Point(23, 76)
        Me.cbEnabled.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cbEnabled.Name = "cbEnabled"
        Me.cbEnabled.Size = New System.Drawing.Size(200, 24)
        Me.cbEnabled.TabIndex = 0
        Me.cbEnabled.Text = "Enable email notifications"
        Me.cbEnabled.UseVisualStyleBackColor = True
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'pnlControls
        '
        Me.pnlControls.Controls.Add(Me.btnCancel)
        Me.pnlControls.Controls.Add(Me.btnSave)
        Me.pnlControls.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlControls.Location = New System.Drawing.Point(0, 676)
        Me.pnlControls.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pnlControls.Name = "pnlControls"
        Me.pnlControls.Size = New System.Drawing.Size(752, 68)
        Me.pnlControls.TabIndex = 7
        '
        'tbPages
        '
        Me.tbPages.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.tbPages.Controls.Add(Me.tbpageMailServerSettings)
        Me.tbPages.Controls.Add(Me.tbpageTestConfiguration)
        Me.tbPages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbPages.ItemSize = New System.Drawing.Size(0, 1)
        Me.tbPages.Location = New System.Drawing.Point(0, 0)
        Me.tbPages.Margin = New System.Windows.Forms.Padding(0)
        Me.tbPages.Name = "tbPages"
        Me.tbPages.Padding = New System.Drawing.Point(0, 0)
        Me.tbPages.SelectedIndex = 0
        Me.tbPages.Size = New System.Drawing.Size(752, 676)
        Me.tbPages.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.tbPages.TabIndex = 0
        '
        'tbpageMailServerSettings
        '
        Me.tbpageMailServerSettings.AutoScroll = True
        Me.tbpageMailServerSettings.BackColor = System.Drawing.Color.White
        Me.tbpageMailServerSettings.Controls.Add(Me.Label6)
        Me.tbpageMailServerSettings.Controls.Add(Me.TableLayoutPanel3)
        Me.tbpageMailServerSettings.Controls.Add(Me.Label4)
        Me.tbpageMailServerSettings.Controls.Add(Me.Label12)
        Me.tbpageMailServerSettings.Controls.Add(Me.txtDefaultFrom)
        Me.tbpageMailServerSettings.Controls.Add(Me.Label15)
        Me.tbpageMailServerSettings.Controls.Add(Me.Label16)
        Me.tbpageMailServerSettings.Controls.Add(Me.Label13)
        Me.tbpageMailServerSettings.Controls.Add(Me.Label14)
        Me.tbpageMailServerSettings.Controls.Add(Me.Label7)
        Me.tbpageMailServerSettings.Controls.Add(Me.Label5)
        Me.tbpageMailServerSettings.Controls.Add(Me.cbEnabled)
        Me.tbpageMailServerSettings.Controls.Add(Me.TableLayoutPanel1)
        Me.tbpageMailServerSettings.Location = New System.Drawing.Point(4, 5)
        Me.tbpageMailServerSettings.Margin = New System.Windows.Forms.Padding(0)
        Me.tbpageMailServerSettings.Name = "tbpageMailServerSettings"
        Me.tbpageMailServerSettings.Size = New System.Drawing.Size(744, 667)
        Me.tbpageMailServerSettings.TabIndex = 0
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.White
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label6.ForeColor = System.Drawing.Color.Black
        Me.Label6.Location = New System.Drawing.Point(23, 636)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(681, 2)
        Me.Label6.TabIndex = 15
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.txtPassword, 0, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.cbNoCredentials, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.lblPassword, 0, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.lblUserName, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.txtUserName, 0, 2)
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(20, 434)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 5
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(679, 176)
        Me.TableLayoutPanel3.TabIndex = 14
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Black
        Me.Label4.Location = New System.Drawing.Point(20, 391)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(221, 25)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Authentication Settings"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(20, 682)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(155, 20)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "Default From address"
        '
        'txtDefaultFrom
        '
        Me.txtDefaultFrom.Location = New System.Drawing.Point(24, 709)
        Me.txtDefaultFrom.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtDefaultFrom.Name = "txtDefaultFrom"
        Me.txtDefaultFrom.Size = New System.Drawing.Size(677, 27)
        Me.txtDefaultFrom.TabIndex = 2
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.ForeColor = System.Drawing.Color.Black
        Me.Label15.Location = New System.Drawing.Point(20, 643)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(161, 25)
        Me.Label15.TabIndex = 9
        Me.Label15.Text = "Content Settings"
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.White
        Me.Label16.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label16.ForeColor = System.Drawing.Color.Black
        Me.Label16.Location = New System.Drawing.Point(23, 381)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(681, 2)
        Me.Label16.TabIndex = 8
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.Black
        Me.Label13.Location = New System.Drawing.Point(20, 134)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(147, 25)
        Me.Label13.TabIndex = 7
        Me.Label13.Text = "Server Settings"
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.White
        Me.Label14.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label14.ForeColor = System.Drawing.Color.Black
        Me.Label14.Location = New System.Drawing.Point(23, 124)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(681, 2)
        Me.Label14.TabIndex = 11
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.Black
        Me.Label7.Location = New System.Drawing.Point(20, 20)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(210, 30)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Email Configuration"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label5.ForeColor = System.Drawing.Color.Black
        Me.Label5.Location = New System.Drawing.Point(23, 53)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(681, 2)
        Me.Label5.TabIndex = 9
        '
        'tbpageTestConfiguration
        '
        Me.tbpageTestConfiguration.BackColor = System.Drawing.Color.White
        Me.tbpageTestConfiguration.Controls.Add(Me.btnSend)
        Me.tbpageTestConfiguration.Controls.Add(Me.Label22)
        Me.tbpageTestConfiguration.Controls.Add(Me.txtTestText)
        Me.tbpageTestConfiguration.Controls.Add(Me.txtTestSubject)
        Me.tbpageTestConfiguration.Controls.Add(Me.Label23)
        Me.tbpageTestConfiguration.Controls.Add(Me.txtTestTo)
        Me.tbpageTestConfiguration.Controls.Add(Me.Label24)
        Me.tbpageTestConfiguration.Controls.Add(Me.TableLayoutPanel2)
        Me.tbpageTestConfiguration.Controls.Add(Me.Label10)
        Me.tbpageTestConfiguration.Controls.Add(Me.Label11)
        Me.tbpageTestConfiguration.Location = New System.Drawing.Point(4, 5)
        Me.tbpageTestConfiguration.Margin = New System.Windows.Forms.Padding(0)
        Me.tbpageTestConfiguration.Name = "tbpageTestConfiguration"
        Me.tbpageTestConfiguration.Size = New System.Drawing.Size(744, 667)
        Me.tbpageTestConfiguration.TabIndex = 2
        '
        'btnSend
        '
        Me.btnSend.Location = New System.Drawing.Point(26, 522)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(166, 35)
        Me.btnSend.TabIndex = 23
        Me.btnSend.Text = "Send test email"
        Me.btnSend.UseVisualStyleBackColor = True
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Label22.Location = New System.Drawing.Point(26, 390)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(124, 20)
        Me.Label22.TabIndex = 22
        Me.Label22.Text = "Message content"
        '
        'txtTestText
        '
        Me.txtTestText.Location = New System.Drawing.Point(26, 416)
        Me.txtTestText.Multiline = True
        Me.txtTestText.Name = "txtTestText"
        Me.txtTestText.Size = New System.Drawing.Size(698, 95)
        Me.txtTestText.TabIndex = 21
        Me.txtTestText.Text = "This is a test message sent from Quality Window email notification configuration " &
    "tool."
        '
        'txtTestSubject
        '
        Me.txtTestSubject.Location = New System.Drawing.Point(26, 332)
        Me.txtTestSubject.Name = "txtTestSubject"
        Me.txtTestSubject.Size = New System.Drawing.Size(698, 27)
        Me.txtTestSubject.TabIndex = 20
        Me.txtTestSubject.Text = "Quality Window notification test email"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Label23.Location = New System.Drawing.Point(26, 308)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(63, 20)
        Me.Label23.TabIndex = 19
        Me.Label23.Text = "Subject "
        '
        'txtTestTo
        '
        Me.txtTestTo.Location = New System.Drawing.Point(26, 260)
        Me.txtTestTo.Name = "txtTestTo"
        Me.txtTestTo.Size = New System.Drawing.Size(698, 27)
        Me.txtTestTo.TabIndex = 18
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Label24.Location = New System.Drawing.Point(26, 231)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(25, 20)
        Me.Label24.TabIndex = 17
        Me.Label24.Text = "To"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 26.42857!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 73.57143!))
        Me.TableLayoutPanel2.Controls.Add(Me.Label19, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label18, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label17, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Label21, 0, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.lblTestServerAddress, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lblTestPort, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.lblTestUserName, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.lblTestDefaultFrom, 1, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.lblTestIgnoreCerts, 1, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.Label3, 0, 4)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(26, 87)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 5
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(701, 117)
        Me.TableLayoutPanel2.TabIndex = 16
        '
        'Label19
        '
        Me.Label19.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Label19.Location = New System.Drawing.Point(4, 2)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(116, 20)
        Me.Label19.TabIndex = 0
        Me.Label19.Text = "Server Address:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label18
        '
        Me.Label18.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Label18.Location = New System.Drawing.Point(4, 25)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(41, 20)
        Me.Label18.TabIndex = 1
        Me.Label18.Text = "Port:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label17
        '
        Me.Label17.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Label17.Location = New System.Drawing.Point(4, 48)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(89, 20)
        Me.Label17.TabIndex = 2
        Me.Label17.Text = "User Name:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label21
        '
        Me.Label21.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Label21.Location = New System.Drawing.Point(4, 71)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(161, 20)
        Me.Label21.TabIndex = 9
        Me.Label21.Text = "Default From Address:"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTestServerAddress
        '
        Me.lblTestServerAddress.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblTestServerAddress.AutoSize = True
        Me.lblTestServerAddress.Location = New System.Drawing.Point(189, 2)
        Me.lblTestServerAddress.Name = "lblTestServerAddress"
        Me.lblTestServerAddress.Size = New System.Drawing.Size(41, 20)
        Me.lblTestServerAddress.TabIndex = 10
        Me.lblTestServerAddress.Text = "TEST"
        '
        'lblTestPort
        '
        Me.lblTestPort.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblTestPort.AutoSize = True
        Me.lblTestPort.Location = New System.Drawing.Point(189, 25)
        Me.lblTestPort.Name = "lblTestPort"
        Me.lblTestPort.Size = New System.Drawing.Size(41, 20)
        Me.lblTestPort.TabIndex = 11
        Me.lblTestPort.Text = "TEST"
        '
        'lblTestUserName
        '
        Me.lblTestUserName.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblTestUserName.AutoSize = True
        Me.lblTestUserName.Location = New System.Drawing.Point(189, 48)
        Me.lblTestUserName.Name = "lblTestUserName"
        Me.lblTestUserName.Size = New System.Drawing.Size(41, 20)
        Me.lblTestUserName.TabIndex = 12
        Me.lblTestUserName.Text = "TEST"
        '
        'lblTestDefaultFrom
        '
        Me.lblTestDefaultFrom.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblTestDefaultFrom.AutoSize = True
        Me.lblTestDefaultFrom.Location = New System.Drawing.Point(189, 71)
        Me.lblTestDefaultFrom.Name = "lblTestDefaultFrom"
        Me.lblTestDefaultFrom.Size = New System.Drawing.Size(41, 20)
        Me.lblTestDefaultFrom.TabIndex = 13
        Me.lblTestDefaultFrom.Text = "TEST"
        '
        'lblTestIgnoreCerts
        '
        Me.lblTestIgnoreCerts.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblTestIgnoreCerts.AutoSize = True
        Me.lblTestIgnoreCerts.Location = New System.Drawing.Point(189, 94)
        Me.lblTestIgnoreCerts.Name = "lblTestIgnoreCerts"
        Me.lblTestIgnoreCerts.Size = New System.Drawing.Size(41, 20)
        Me.lblTestIgnoreCerts.TabIndex = 15
        Me.lblTestIgnoreCerts.Text = "TEST"
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(4, 94)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(174, 20)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "Ignore certificate errors:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Segoe UI", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.Black
        Me.Label10.Location = New System.Drawing.Point(17, 21)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(195, 30)
        Me.Label10.TabIndex = 15
        Me.Label10.Text = "Test Configuration"
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.White
        Me.Label11.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label11.ForeColor = System.Drawing.Color.Black
        Me.Label11.Location = New System.Drawing.Point(23, 62)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(1173, 2)
        Me.Label11.TabIndex = 14
        '
        'pnlPage
        '
        Me.pnlPage.BackColor = System.Drawing.Color.White
        Me.pnlPage.Controls.Add(Me.tbPages)
        Me.pnlPage.Controls.Add(Me.pnlControls)
        Me.pnlPage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlPage.Location = New System.Drawing.Point(185, 2)
        Me.pnlPage.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pnlPage.Name = "pnlPage"
        Me.pnlPage.Size = New System.Drawing.Size(752, 744)
        Me.pnlPage.TabIndex = 11
        '
        'pnlMenu
        '
        Me.pnlMenu.BackColor = System.Drawing.Color.White
        Me.pnlMenu.Controls.Add(Me.tsMenu)
        Me.pnlMenu.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlMenu.Location = New System.Drawing.Point(2, 2)
        Me.pnlMenu.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pnlMenu.Name = "pnlMenu"
        Me.pnlMenu.Size = New System.Drawing.Size(183, 744)
        Me.pnlMenu.TabIndex = 10
        '
        'tsMenu
        '
        Me.tsMenu.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tsMenu.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsMenu.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbEmailServerSettings, Me.tsbTestConfiguration})
        Me.tsMenu.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.tsMenu.Location = New System.Drawing.Point(0, 0)
        Me.tsMenu.Name = "tsMenu"
        Me.tsMenu.Size = New System.Drawing.Size(183, 744)
        Me.tsMenu.TabIndex = 0
        Me.tsMenu.Text = "ToolStrip1"
        '
        'tsbEmailServerSettings
        '
        Me.tsbEmailServerSettings.Checked = True
        Me.tsbEmailServerSettings.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsbEmailServerSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbEmailServerSettings.Image = CType(resources.GetObject("tsbEmailServerSettings.Image"), System.Drawing.Image)
        Me.tsbEmailServerSettings.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbEmailServerSettings.Name = "tsbEmailServerSettings"
        Me.tsbEmailServerSettings.Padding = New System.Windows.Forms.Padding(3)
        Me.tsbEmailServerSettings.Size = New System.Drawing.Size(181, 31)
        Me.tsbEmailServerSettings.Text = "Email Configuration"
        Me.tsbEmailServerSettings.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tsbTestConfiguration
        '
        Me.tsbTestConfiguration.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbTestConfiguration.Image = CType(resources.GetObject("tsbTestConfiguration.Image"), System.Drawing.Image)
        Me.tsbTestConfiguration.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbTestConfiguration.Name = "tsbTestConfiguration"
        Me.tsbTestConfiguration.Padding = New System.Windows.Forms.Padding(3)
        Me.tsbTestConfiguration.Size = New System.Drawing.Size(181, 31)
        Me.tsbTestConfiguration.Text = "Test Configuration"
        Me.tsbTestConfiguration.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'EmailServerOptionsDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(939, 748)
        Me.Controls.Add(Me.pnlPage)
        Me.Controls.Add(Me.pnlMenu)
        Me.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MinimumSize = New System.Drawing.Size(955, 741)
        Me.Name = "EmailServerOptionsDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Style.MdiChild.IconHorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.Style.MdiChild.IconVerticalAlignment = System.Windows.Forms.VisualStyles.VerticalAlignment.Center
        Me.Text = "Email Settings"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.pnlControls.ResumeLayout(False)
        Me.tbPages.ResumeLayout(False)
        Me.tbpageMailServerSettings.ResumeLayout(False)
        Me.tbpageMailServerSettings.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.tbpageTestConfiguration.ResumeLayout(False)
        Me.tbpageTestConfiguration.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.pnlPage.ResumeLayout(False)
        Me.pnlMenu.ResumeLayout(False)
        Me.pnlMenu.PerformLayout()
        Me.tsMenu.ResumeLayout(False)
        Me.tsMenu.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnSave As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents lblUserName As Label
    Friend WithEvents lblPassword As Label
    Friend WithEvents txtPassword As TextBox
    Friend WithEvents txtUserName As TextBox
    Friend WithEvents txtAddress As TextBox
    Friend WithEvents txtPort As MaskedTextBox
    Friend WithEvents cbEnabled As CheckBox
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents pnlControls As Panel
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundWorker2 As System.ComponentModel.BackgroundWorker
    Friend WithEvents tbPages As TabControl
    Friend WithEvents tbpageMailServerSettings As TabPage
    Friend WithEvents tbpageTestConfiguration As TabPage
    Friend WithEvents pnlPage As Panel
    Friend WithEvents pnlMenu As Panel
    Friend WithEvents tsMenu As ToolStrip
    Friend WithEvents tsbEmailServerSettings As ToolStripButton
    Friend WithEvents tsbTestConfiguration As ToolStripButton
    Friend WithEvents Label5 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents Label15 As Label
    Friend WithEvents Label16 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents txtDefaultFrom As TextBox
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents Label17 As Label
    Friend WithEvents Label18 As Label
    Friend WithEvents Label19 As Label
    Friend WithEvents Label21 As Label
    Friend WithEvents Label22 As Label
    Friend WithEvents txtTestText As TextBox
    Friend WithEvents txtTestSubject As TextBox
    Friend WithEvents Label23 As Label
    Friend WithEvents txtTestTo As TextBox
    Friend WithEvents Label24 As Label
    Friend WithEvents btnSend As Button
    Friend WithEvents lblTestServerAddress As Label
    Friend WithEvents lblTestPort As Label
    Friend WithEvents lblTestUserName As Label
    Friend WithEvents lblTestDefaultFrom As Label
    Friend WithEvents cbIgnoreCertErrors As CheckBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents cbNoCredentials As CheckBox
    Friend WithEvents lblTestIgnoreCerts As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents Label6 As Label
End Class
