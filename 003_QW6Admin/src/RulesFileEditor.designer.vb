<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RulesFileEditor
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
Me.components = New System.ComponentModel.Container()
Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RulesFileEditor))
Me.Label7 = New System.Windows.Forms.Label()
Me.RulesBindingSource = New System.Windows.Forms.BindingSource(Me.components)
Me.RulesToolStrip = New System.Windows.Forms.ToolStrip()
Me.SaveToolStripButton = New System.Windows.Forms.ToolStripButton()
Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
Me.AddNewToolStripButton = New System.Windows.Forms.ToolStripButton()
Me.InsertNewToolStripButton = New System.Windows.Forms.ToolStripButton()
Me.InsertNewAfterToolStripButton = New System.Windows.Forms.ToolStripButton()
Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
Me.UndoToolStripButton = New System.Windows.Forms.ToolStripButton()
Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
Me.CopyToolStripButton = New System.Windows.Forms.ToolStripButton()
Me.PasteToolStripButton = New System.Windows.Forms.ToolStripButton()
Me.DeleteToolStripButton = New System.Windows.Forms.ToolStripButton()
Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
Me.LoadToolStripButton = New System.Windows.Forms.ToolStripButton()
Me.LoadDefaultToolStripButton = New System.Windows.Forms.ToolStripButton()
Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
Me.HelpToolStripButton = New System.Windows.Forms.ToolStripButton()
Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
Me.RuleDescriptionTextBox = New System.Windows.Forms.TextBox()
Me.RuleZoneComboBox = New System.Windows.Forms.ComboBox()
Me.Label5 = New System.Windows.Forms.Label()
Me.RuleConditionComboBox = New System.Windows.Forms.ComboBox()
Me.Label4 = New System.Windows.Forms.Label()
Me.RuleMaxTextBox = New System.Windows.Forms.TextBox()
Me.Label3 = New System.Windows.Forms.Label()
Me.RuleMinTextBox = New System.Windows.Forms.TextBox()
Me.Label2 = New System.Windows.Forms.Label()
Me.RuleCodeTextBox = New System.Windows.Forms.TextBox()
Me.Label1 = New System.Windows.Forms.Label()
Me.RuleDetailsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
Me.pnlBottomControls = New System.Windows.Forms.Panel()
Me.TabControl1 = New System.Windows.Forms.TabControl()
Me.tbProperties = New System.Windows.Forms.TabPage()
Me.cbRequireAcknowledgement = New System.Windows.Forms.CheckBox()
Me.Label10 = New System.Windows.Forms.Label()
Me.tbEmailNotifications = New System.Windows.Forms.TabPage()
Me.TabControl2 = New System.Windows.Forms.TabControl()
Me.TabPage2 = New System.Windows.Forms.TabPage()
Me.txtNotificationText = New System.Windows.Forms.TextBox()
Me.Panel2 = New System.Windows.Forms.Panel()
Me.btnDefaultText = New System.Windows.Forms.Button()
Me.TabPage3 = New System.Windows.Forms.TabPage()
Me.txtNotificationHTML = New System.Windows.Forms.TextBox()
Me.Panel3 = New System.Windows.Forms.Panel()
Me.btnDefaultHTML = New System.Windows.Forms.Button()
Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
Me.Label9 = New System.Windows.Forms.Label()
Me.Label6 = New System.Windows.Forms.Label()
Me.txtNotificationTo = New System.Windows.Forms.TextBox()
Me.txtNotificationSubject = New System.Windows.Forms.TextBox()
Me.Label8 = New System.Windows.Forms.Label()
Me.txtNotificationFrom = New System.Windows.Forms.TextBox()
Me.cbNotificationEnabled = New System.Windows.Forms.CheckBox()
Me.tbAckNotifications = New System.Windows.Forms.TabPage()
Me.TabControl3 = New System.Windows.Forms.TabControl()
Me.TabPage1 = New System.Windows.Forms.TabPage()
Me.txtAckNotificationText = New System.Windows.Forms.TextBox()
Me.Panel4 = New System.Windows.Forms.Panel()
Me.btnAckDefaultText = New System.Windows.Forms.Button()
Me.TabPage4 = New System.Windows.Forms.TabPage()
Me.txtAckNotificationHTML = New System.Windows.Forms.TextBox()
Me.Panel5 = New System.Windows.Forms.Panel()
Me.btnAckDefaultHTML = New System.Windows.Forms.Button()
Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
Me.Label11 = New System.Windows.Forms.Label()
Me.Label12 = New System.Windows.Forms.Label()
Me.txtAckNotificationTo = New System.Windows.Forms.TextBox()
Me.txtAckNotificationSubject = New System.Windows.Forms.TextBox()
Me.Label13 = New System.Windows.Forms.Label()
Me.txtAckNotificationFrom = New System.Windows.Forms.TextBox()
Me.cbAckNotificationEnabled = New System.Windows.Forms.CheckBox()
Me.RulesDataGridView = New QW6Admin.DataGridViewEx()
Me.RuleNameTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
Me.RuleDescriptionTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
Me.chkbAlarms = New System.Windows.Forms.CheckBox()
Me.chkbRecalculateAlarmsOnEdit = New System.Windows.Forms.CheckBox()
CType(Me.RulesBindingSource,System.ComponentModel.ISupportInitialize).BeginInit
Me.RulesToolStrip.SuspendLayout
CType(Me.RuleDetailsBindingSource,System.ComponentModel.ISupportInitialize).BeginInit
Me.pnlBottomControls.SuspendLayout
Me.TabControl1.SuspendLayout
Me.tbProperties.SuspendLayout
Me.tbEmailNotifications.SuspendLayout
Me.TabControl2.SuspendLayout
Me.TabPage2.SuspendLayout
Me.Panel2.SuspendLayout
Me.TabPage3.SuspendLayout
Me.Panel3.SuspendLayout
Me.TableLayoutPanel1.SuspendLayout
Me.tbAckNotifications.SuspendLayout
Me.TabControl3.SuspendLayout
Me.TabPage1.SuspendLayout
Me.Panel4.SuspendLayout
Me.TabPage4.SuspendLayout
Me.Panel5.SuspendLayout
Me.TableLayoutPanel2.SuspendLayout
CType(Me.RulesDataGridView,System.ComponentModel.ISupportInitialize).BeginInit
Me.SuspendLayout
'
'Label7
'
Me.Label7.AutoSize = true
Me.Label7.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
Me.Label7.Location = New System.Drawing.Point(3, 103)
Me.Label7.Name = "Label7"
Me.Label7.Size = New System.Drawing.Size(108, 17)
Me.Label7.TabIndex = 38
Me.Label7.Text = "Rule Definitions"
'
'RulesBindingSource
'
Me.RulesBindingSource.AllowNew = true
AddHandler Me.RulesBindingSource.PositionChanged, AddressOf Me.RulesBindingSource_PositionChanged
'
'RulesToolStrip
'
Me.RulesToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
Me.RulesToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
Me.RulesToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveToolStripButton, Me.toolStripSeparator, Me.AddNewToolStripButton, Me.InsertNewToolStripButton, Me.InsertNewAfterToolStripButton, Me.ToolStripSeparator2, Me.UndoToolStripButton, Me.ToolStripSeparator4, Me.CopyToolStripButton, Me.PasteToolStripButton, Me.DeleteToolStripButton, Me.toolStripSeparator1, Me.LoadToolStripButton, Me.LoadDefaultToolStripButton, Me.ToolStripSeparator3, Me.HelpToolStripButton, Me.ToolStripSeparator5})
Me.RulesToolStrip.Location = New System.Drawing.Point(0, 0)
Me.RulesToolStrip.Name = "RulesToolStrip"
Me.RulesToolStrip.Padding = New System.Windows.Forms.Padding(3, 0, 1, 0)
Me.RulesToolStrip.Size = New System.Drawing.Size(1223, 27)
Me.RulesToolStrip.TabIndex = 42
Me.RulesToolStrip.Text = "ToolStrip1"
'
'SaveToolStripButton
'
Me.SaveToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
Me.SaveToolStripButton.Image = CType(resources.GetObject("SaveToolStripButton.Image"),System.Drawing.Image)
Me.SaveToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
Me.SaveToolStripButton.Name = "SaveToolStripButton"
Me.SaveToolStripButton.Size = New System.Drawing.Size(24, 24)
Me.SaveToolStripButton.Text = "&Save"
'
'toolStripSeparator
'
Me.toolStripSeparator.Name = "toolStripSeparator"
Me.toolStripSeparator.Size = New System.Drawing.Size(6, 27)
'
'AddNewToolStripButton
'
Me.AddNewToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
Me.AddNewToolStripButton.Image = My.Resources.Resources.TableRowAdd16x16
Me.AddNewToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
Me.AddNewToolStripButton.Name = "AddNewToolStripButton"
Me.AddNewToolStripButton.Size = New System.Drawing.Size(24, 24)
Me.AddNewToolStripButton.Text = "Add New"
'
'InsertNewToolStripButton
'
Me.InsertNewToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
Me.InsertNewToolStripButton.Image = My.Resources.Resources.TableRowAddBefore16x16
Me.InsertNewToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
Me.InsertNewToolStripButton.Name = "InsertNewToolStripButton"
Me.InsertNewToolStripButton.Size = New System.Drawing.Size(24, 24)
Me.InsertNewToolStripButton.Text = "Insert Before"
'
'InsertNewAfterToolStripButton
'
Me.InsertNewAfterToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
Me.InsertNewAfterToolStripButton.Image = My.Resources.Resources.TableRowAddAfter16x16
Me.InsertNewAfterToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
Me.InsertNewAfterToolStripButton.Name = "InsertNewAfterToolStripButton"
Me.InsertNewAfterToolStripButton.Size = New System.Drawing.Size(24, 24)
Me.InsertNewAfterToolStripButton.Text = "Insert After"
'
'ToolStripSeparator2
'
Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 27)
'
'UndoToolStripButton
'
Me.UndoToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
Me.UndoToolStripButton.Image = My.Resources.Resources.Undo16x16
Me.UndoToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
Me.UndoToolStripButton.Name = "UndoToolStripButton"
Me.UndoToolStripButton.Size = New System.Drawing.Size(24, 24)
Me.UndoToolStripButton.Text = "Undo"
'
'ToolStripSeparator4
'
Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 27)
'
'CopyToolStripButton
'
Me.CopyToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
Me.CopyToolStripButton.Image = CType(resources.GetObject("CopyToolStripButton.Image"),System.Drawing.Image)
Me.CopyToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
Me.CopyToolStripButton.Name = "CopyToolStripButton"
Me.CopyToolStripButton.Size = New System.Drawing.Size(24, 24)
Me.CopyToolStripButton.Text = "&Copy"
'
'PasteToolStripButton
'
Me.PasteToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
Me.PasteToolStripButton.Image = CType(resources.GetObject("PasteToolStripButton.Image"),System.Drawing.Image)
Me.PasteToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
Me.PasteToolStripButton.Name = "PasteToolStripButton"
Me.PasteToolStripButton.Size = New System.Drawing.Size(24, 24)
Me.PasteToolStripButton.Text = "&Paste"
'
'DeleteToolStripButton
'
Me.DeleteToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
Me.DeleteToolStripButton.Image = My.Resources.Resources.Delete16x16
Me.DeleteToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
Me.DeleteToolStripButton.Name = "DeleteToolStripButton"
Me.DeleteToolStripButton.Size = New System.Drawing.Size(24, 24)
Me.DeleteToolStripButton.Text = "Delete"
'
'toolStripSeparator1
'
Me.toolStripSeparator1.Name = "toolStripSeparator1"
Me.toolStripSeparator1.Size = New System.Drawing.Size(6, 27)
'
'LoadToolStripButton
'
Me.LoadToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
Me.LoadToolStripButton.Image = My.Resources.Resources.Refresh16x16
Me.LoadToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
Me.LoadToolStripButton.Name = "LoadToolStripButton"
Me.LoadToolStripButton.Size = New System.Drawing.Size(24, 24)
Me.LoadToolStripButton.Text = "Reload "
'
'LoadDefaultToolStripButton
'
Me.LoadDefaultToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
Me.LoadDefaultToolStripButton.Image = My.Resources.Resources.Relace16x16
Me.LoadDefaultToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
Me.LoadDefaultToolStripButton.Name = "LoadDefaultToolStripButton"
Me.LoadDefaultToolStripButton.Size = New System.Drawing.Size(24, 24)
Me.LoadDefaultToolStripButton.Text = "Load Default"
'
'ToolStripSeparator3
'
Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 27)
'
'HelpToolStripButton
'
Me.HelpToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
Me.HelpToolStripButton.Image = CType(resources.GetObject("HelpToolStripButton.Image"),System.Drawing.Image)
Me.HelpToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
Me.HelpToolStripButton.Name = "HelpToolStripButton"
Me.HelpToolStripButton.Size = New System.Drawing.Size(24, 24)
Me.HelpToolStripButton.Text = "He&lp"
'
'ToolStripSeparator5
'
Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 27)
'
'RuleDescriptionTextBox
'
Me.RuleDescriptionTextBox.Dock = System.Windows.Forms.DockStyle.Bottom
Me.RuleDescriptionTextBox.Location = New System.Drawing.Point(5, 311)
Me.RuleDescriptionTextBox.Multiline = true
Me.RuleDescriptionTextBox.Name = "RuleDescriptionTextBox"
Me.RuleDescriptionTextBox.Size = New System.Drawing.Size(1199, 159)
Me.RuleDescriptionTextBox.TabIndex = 43
'
'RuleZoneComboBox
'
Me.RuleZoneComboBox.FormattingEnabled = true
Me.RuleZoneComboBox.Location = New System.Drawing.Point(3, 247)
Me.RuleZoneComboBox.Name = "RuleZoneComboBox"
Me.RuleZoneComboBox.Size = New System.Drawing.Size(240, 23)
Me.RuleZoneComboBox.TabIndex = 41
'
'Label5
'
Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
Me.Label5.AutoSize = true
Me.Label5.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Bold)
Me.Label5.Location = New System.Drawing.Point(5, 230)
Me.Label5.Name = "Label5"
Me.Label5.Size = New System.Drawing.Size(35, 15)
Me.Label5.TabIndex = 40
Me.Label5.Text = "Zone"
'
'RuleConditionComboBox
'
Me.RuleConditionComboBox.FormattingEnabled = true
Me.RuleConditionComboBox.Location = New System.Drawing.Point(3, 189)
Me.RuleConditionComboBox.Name = "RuleConditionComboBox"
Me.RuleConditionComboBox.Size = New System.Drawing.Size(238, 23)
Me.RuleConditionComboBox.TabIndex = 39
'
'Label4
'
Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
Me.Label4.AutoSize = true
Me.Label4.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Bold)
Me.Label4.Location = New System.Drawing.Point(5, 172)
Me.Label4.Name = "Label4"
Me.Label4.Size = New System.Drawing.Size(60, 15)
Me.Label4.TabIndex = 38
Me.Label4.Text = "Condition"
'
'RuleMaxTextBox
'
Me.RuleMaxTextBox.Location = New System.Drawing.Point(3, 134)
Me.RuleMaxTextBox.Name = "RuleMaxTextBox"
Me.RuleMaxTextBox.Size = New System.Drawing.Size(240, 23)
Me.RuleMaxTextBox.TabIndex = 37
'
'Label3
'
Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
Me.Label3.AutoSize = true
Me.Label3.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Bold)
Me.Label3.Location = New System.Drawing.Point(5, 117)
Me.Label3.Name = "Label3"
Me.Label3.Size = New System.Drawing.Size(100, 15)
Me.Label3.TabIndex = 36
Me.Label3.Text = "Maximum points"
'
'RuleMinTextBox
'
Me.RuleMinTextBox.Location = New System.Drawing.Point(3, 88)
Me.RuleMinTextBox.Name = "RuleMinTextBox"
Me.RuleMinTextBox.Size = New System.Drawing.Size(240, 23)
Me.RuleMinTextBox.TabIndex = 35
'
'Label2
'
Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
Me.Label2.AutoSize = true
Me.Label2.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Bold)
Me.Label2.Location = New System.Drawing.Point(5, 70)
Me.Label2.Name = "Label2"
Me.Label2.Size = New System.Drawing.Size(97, 15)
Me.Label2.TabIndex = 34
Me.Label2.Text = "Minimum points"
'
'RuleCodeTextBox
'
Me.RuleCodeTextBox.Enabled = false
Me.RuleCodeTextBox.Location = New System.Drawing.Point(3, 32)
Me.RuleCodeTextBox.Name = "RuleCodeTextBox"
Me.RuleCodeTextBox.Size = New System.Drawing.Size(238, 23)
Me.RuleCodeTextBox.TabIndex = 33
'
'Label1
'
Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
Me.Label1.AutoSize = true
Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Bold)
Me.Label1.Location = New System.Drawing.Point(5, 15)
Me.Label1.Name = "Label1"
Me.Label1.Size = New System.Drawing.Size(88, 15)
Me.Label1.TabIndex = 32
Me.Label1.Text = "Rule Identifier"
'
'RuleDetailsBindingSource
'
Me.RuleDetailsBindingSource.AllowNew = true
'
'pnlBottomControls
'
Me.pnlBottomControls.Controls.Add(Me.TabControl1)
Me.pnlBottomControls.Dock = System.Windows.Forms.DockStyle.Bottom
Me.pnlBottomControls.Location = New System.Drawing.Point(0, 289)
Me.pnlBottomControls.Name = "pnlBottomControls"
Me.pnlBottomControls.Padding = New System.Windows.Forms.Padding(3)
Me.pnlBottomControls.Size = New System.Drawing.Size(1223, 513)
Me.pnlBottomControls.TabIndex = 44
'
'TabControl1
'
Me.TabControl1.Controls.Add(Me.tbProperties)
Me.TabControl1.Controls.Add(Me.tbEmailNotifications)
Me.TabControl1.Controls.Add(Me.tbAckNotifications)
Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
Me.TabControl1.Location = New System.Drawing.Point(3, 3)
Me.TabControl1.Name = "TabControl1"
Me.TabControl1.Padding = New System.Drawing.Point(6, 5)
Me.TabControl1.SelectedIndex = 0
Me.TabControl1.Size = New System.Drawing.Size(1217, 507)
Me.TabControl1.TabIndex = 44
'
'tbProperties
'
Me.tbProperties.Controls.Add(Me.cbRequireAcknowledgement)
Me.tbProperties.Controls.Add(Me.Label10)
Me.tbProperties.Controls.Add(Me.RuleDescriptionTextBox)
Me.tbProperties.Controls.Add(Me.RuleZoneComboBox)
Me.tbProperties.Controls.Add(Me.RuleCodeTextBox)
Me.tbProperties.Controls.Add(Me.Label2)
Me.tbProperties.Controls.Add(Me.Label1)
Me.tbProperties.Controls.Add(Me.Label5)
Me.tbProperties.Controls.Add(Me.RuleMinTextBox)
Me.tbProperties.Controls.Add(Me.RuleMaxTextBox)
Me.tbProperties.Controls.Add(Me.RuleConditionComboBox)
Me.tbProperties.Controls.Add(Me.Label4)
Me.tbProperties.Controls.Add(Me.Label3)
Me.tbProperties.Location = New System.Drawing.Point(4, 28)
Me.tbProperties.Name = "tbProperties"
Me.tbProperties.Padding = New System.Windows.Forms.Padding(5)
Me.tbProperties.Size = New System.Drawing.Size(1209, 475)
Me.tbProperties.TabIndex = 0
Me.tbProperties.Text = "Properties"
Me.tbProperties.UseVisualStyleBackColor = true
'
'cbRequireAcknowledgement
'
Me.cbRequireAcknowledgement.AutoSize = true
Me.cbRequireAcknowledgement.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
Me.cbRequireAcknowledgement.Location = New System.Drawing.Point(262, 36)
Me.cbRequireAcknowledgement.Name = "cbRequireAcknowledgement"
Me.cbRequireAcknowledgement.Size = New System.Drawing.Size(179, 19)
Me.cbRequireAcknowledgement.TabIndex = 45
Me.cbRequireAcknowledgement.Text = "Require Acknowledgement"
Me.cbRequireAcknowledgement.UseVisualStyleBackColor = true
'
'Label10
'
Me.Label10.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
Me.Label10.AutoSize = true
Me.Label10.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Bold)
Me.Label10.Location = New System.Drawing.Point(5, 285)
Me.Label10.Name = "Label10"
Me.Label10.Size = New System.Drawing.Size(71, 15)
Me.Label10.TabIndex = 44
Me.Label10.Text = "Description"
'
'tbEmailNotifications
'
Me.tbEmailNotifications.Controls.Add(Me.TabControl2)
Me.tbEmailNotifications.Controls.Add(Me.TableLayoutPanel1)
Me.tbEmailNotifications.Controls.Add(Me.cbNotificationEnabled)
Me.tbEmailNotifications.Location = New System.Drawing.Point(4, 28)
Me.tbEmailNotifications.Name = "tbEmailNotifications"
Me.tbEmailNotifications.Padding = New System.Windows.Forms.Padding(3)
Me.tbEmailNotifications.Size = New System.Drawing.Size(1209, 475)
Me.tbEmailNotifications.TabIndex = 1
Me.tbEmailNotifications.Text = "Alarm Notifications"
Me.tbEmailNotifications.UseVisualStyleBackColor = true
'
'TabControl2
'
Me.TabControl2.Controls.Add(Me.TabPage2)
Me.TabControl2.Controls.Add(Me.TabPage3)
Me.TabControl2.Dock = System.Windows.Forms.DockStyle.Bottom
Me.TabControl2.Location = New System.Drawing.Point(3, 187)
Me.TabControl2.Name = "TabControl2"
Me.TabControl2.SelectedIndex = 0
Me.TabControl2.Size = New System.Drawing.Size(1203, 285)
Me.TabControl2.TabIndex = 10
'
'TabPage2
'
Me.TabPage2.Controls.Add(Me.txtNotificationText)
Me.TabPage2.Controls.Add(Me.Panel2)
Me.TabPage2.Location = New System.Drawing.Point(4, 24)
Me.TabPage2.Name = "TabPage2"
Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
Me.TabPage2.Size = New System.Drawing.Size(1195, 257)
Me.TabPage2.TabIndex = 0
Me.TabPage2.Text = "Text"
Me.TabPage2.UseVisualStyleBackColor = true
'
'txtNotificationText
'
Me.txtNotificationText.AcceptsReturn = true
Me.txtNotificationText.Dock = System.Windows.Forms.DockStyle.Fill
Me.txtNotificationText.Location = New System.Drawing.Point(3, 3)
Me.txtNotificationText.Multiline = true
Me.txtNotificationText.Name = "txtNotificationText"
Me.txtNotificationText.ScrollBars = System.Windows.Forms.ScrollBars.Both
Me.txtNotificationText.Size = New System.Drawing.Size(1189, 216)
Me.txtNotificationText.TabIndex = 8
Me.txtNotificationText.WordWrap = false
'
'Panel2
'
Me.Panel2.Controls.Add(Me.btnDefaultText)
Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
Me.Panel2.Location = New System.Drawing.Point(3, 219)
Me.Panel2.Name = "Panel2"
Me.Panel2.Size = New System.Drawing.Size(1189, 35)
Me.Panel2.TabIndex = 9
'
'btnDefaultText
'
Me.btnDefaultText.Anchor = System.Windows.Forms.AnchorStyles.Left
Me.btnDefaultText.Location = New System.Drawing.Point(3, 5)
Me.btnDefaultText.Name = "btnDefaultText"
Me.btnDefaultText.Size = New System.Drawing.Size(122, 27)
Me.btnDefaultText.TabIndex = 0
Me.btnDefaultText.Text = "Reset to default"
Me.btnDefaultText.UseVisualStyleBackColor = true
AddHandler Me.btnDefaultText.Click, AddressOf Me.btnDefaultText_Click
'
'TabPage3
'
Me.TabPage3.Controls.Add(Me.txtNotificationHTML)
Me.TabPage3.Controls.Add(Me.Panel3)
Me.TabPage3.Location = New System.Drawing.Point(4, 24)
Me.TabPage3.Name = "TabPage3"
Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
Me.TabPage3.Size = New System.Drawing.Size(1195, 257)
Me.TabPage3.TabIndex = 1
Me.TabPage3.Text = "HTML"
Me.TabPage3.UseVisualStyleBackColor = true
'
'txtNotificationHTML
'
Me.txtNotificationHTML.Dock = System.Windows.Forms.DockStyle.Fill
Me.txtNotificationHTML.Location = New System.Drawing.Point(3, 3)
Me.txtNotificationHTML.Multiline = true
Me.txtNotificationHTML.Name = "txtNotificationHTML"
Me.txtNotificationHTML.ScrollBars = System.Windows.Forms.ScrollBars.Both
Me.txtNotificationHTML.Size = New System.Drawing.Size(1189, 216)
Me.txtNotificationHTML.TabIndex = 0
Me.txtNotificationHTML.WordWrap = false
'
'Panel3
'
Me.Panel3.Controls.Add(Me.btnDefaultHTML)
Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
Me.Panel3.Location = New System.Drawing.Point(3, 219)
Me.Panel3.Name = "Panel3"
Me.Panel3.Size = New System.Drawing.Size(1189, 35)
Me.Panel3.TabIndex = 1
'
'btnDefaultHTML
'
Me.btnDefaultHTML.Anchor = System.Windows.Forms.AnchorStyles.Left
Me.btnDefaultHTML.Location = New System.Drawing.Point(3, 5)
Me.btnDefaultHTML.Name = "btnDefaultHTML"
Me.btnDefaultHTML.Size = New System.Drawing.Size(122, 27)
Me.btnDefaultHTML.TabIndex = 0
Me.btnDefaultHTML.Text = "Reset to default"
Me.btnDefaultHTML.UseVisualStyleBackColor = true
AddHandler Me.btnDefaultHTML.Click, AddressOf Me.btnDefaultHTML_Click
'
'TableLayoutPanel1
'
Me.TableLayoutPanel1.Anchor = System.Windows.Forms.AnchorStyles.Left
Me.TableLayoutPanel1.ColumnCount = 2
Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 797!))
Me.TableLayoutPanel1.Controls.Add(Me.Label9, 0, 2)
Me.TableLayoutPanel1.Controls.Add(Me.Label6, 0, 0)
Me.TableLayoutPanel1.Controls.Add(Me.txtNotificationTo, 1, 1)
Me.TableLayoutPanel1.Controls.Add(Me.txtNotificationSubject, 1, 2)
Me.TableLayoutPanel1.Controls.Add(Me.Label8, 0, 1)
Me.TableLayoutPanel1.Controls.Add(Me.txtNotificationFrom, 1, 0)
Me.TableLayoutPanel1.Location = New System.Drawing.Point(17, 58)
Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
Me.TableLayoutPanel1.RowCount = 3
Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
Me.TableLayoutPanel1.Size = New System.Drawing.Size(878, 102)
Me.TableLayoutPanel1.TabIndex = 7
'
'Label9
'
Me.Label9.Anchor = System.Windows.Forms.AnchorStyles.Right
Me.Label9.AutoSize = true
Me.Label9.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Bold)
Me.Label9.Location = New System.Drawing.Point(29, 77)
Me.Label9.Name = "Label9"
Me.Label9.Size = New System.Drawing.Size(49, 15)
Me.Label9.TabIndex = 6
Me.Label9.Text = "Subject"
'
'Label6
'
Me.Label6.Anchor = System.Windows.Forms.AnchorStyles.Right
Me.Label6.AutoSize = true
Me.Label6.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Bold)
Me.Label6.Location = New System.Drawing.Point(42, 9)
Me.Label6.Name = "Label6"
Me.Label6.Size = New System.Drawing.Size(36, 15)
Me.Label6.TabIndex = 4
Me.Label6.Text = "From"
'
'txtNotificationTo
'
Me.txtNotificationTo.Dock = System.Windows.Forms.DockStyle.Fill
Me.txtNotificationTo.Location = New System.Drawing.Point(84, 37)
Me.txtNotificationTo.Name = "txtNotificationTo"
Me.txtNotificationTo.Size = New System.Drawing.Size(791, 23)
Me.txtNotificationTo.TabIndex = 2
'
'txtNotificationSubject
'
Me.txtNotificationSubject.Dock = System.Windows.Forms.DockStyle.Fill
Me.txtNotificationSubject.Location = New System.Drawing.Point(84, 71)
Me.txtNotificationSubject.Name = "txtNotificationSubject"
Me.txtNotificationSubject.Size = New System.Drawing.Size(791, 23)
Me.txtNotificationSubject.TabIndex = 3
'
'Label8
'
Me.Label8.Anchor = System.Windows.Forms.AnchorStyles.Right
Me.Label8.AutoSize = true
Me.Label8.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Bold)
Me.Label8.Location = New System.Drawing.Point(58, 43)
Me.Label8.Name = "Label8"
Me.Label8.Size = New System.Drawing.Size(20, 15)
Me.Label8.TabIndex = 5
Me.Label8.Text = "To"
'
'txtNotificationFrom
'
Me.txtNotificationFrom.Dock = System.Windows.Forms.DockStyle.Fill
Me.txtNotificationFrom.Location = New System.Drawing.Point(84, 3)
Me.txtNotificationFrom.Name = "txtNotificationFrom"
Me.txtNotificationFrom.Size = New System.Drawing.Size(791, 23)
Me.txtNotificationFrom.TabIndex = 1
'
'cbNotificationEnabled
'
Me.cbNotificationEnabled.AutoSize = true
Me.cbNotificationEnabled.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Bold)
Me.cbNotificationEnabled.Location = New System.Drawing.Point(17, 23)
Me.cbNotificationEnabled.Name = "cbNotificationEnabled"
Me.cbNotificationEnabled.Size = New System.Drawing.Size(236, 19)
Me.cbNotificationEnabled.TabIndex = 0
Me.cbNotificationEnabled.Text = "Enable alarm notifications for this rule"
Me.cbNotificationEnabled.UseVisualStyleBackColor = true
'
'tbAckNotifications
'
Me.tbAckNotifications.Controls.Add(Me.TabControl3)
Me.tbAckNotifications.Controls.Add(Me.TableLayoutPanel2)
Me.tbAckNotifications.Controls.Add(Me.cbAckNotificationEnabled)
Me.tbAckNotifications.Location = New System.Drawing.Point(4, 28)
Me.tbAckNotifications.Name = "tbAckNotifications"
Me.tbAckNotifications.Padding = New System.Windows.Forms.Padding(3)
Me.tbAckNotifications.Size = New System.Drawing.Size(1209, 475)
Me.tbAckNotifications.TabIndex = 2
Me.tbAckNotifications.Text = "Acknowledgement Notifications"
Me.tbAckNotifications.UseVisualStyleBackColor = true
'
'TabControl3
'
Me.TabControl3.Controls.Add(Me.TabPage1)
Me.TabControl3.Controls.Add(Me.TabPage4)
Me.TabControl3.Dock = System.Windows.Forms.DockStyle.Bottom
Me.TabControl3.Location = New System.Drawing.Point(3, 187)
Me.TabControl3.Name = "TabControl3"
Me.TabControl3.SelectedIndex = 0
Me.TabControl3.Size = New System.Drawing.Size(1203, 285)
Me.TabControl3.TabIndex = 11
'
'TabPage1
'
Me.TabPage1.Controls.Add(Me.txtAckNotificationText)
Me.TabPage1.Controls.Add(Me.Panel4)
Me.TabPage1.Location = New System.Drawing.Point(4, 24)
Me.TabPage1.Name = "TabPage1"
Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
Me.TabPage1.Size = New System.Drawing.Size(1195, 257)
Me.TabPage1.TabIndex = 0
Me.TabPage1.Text = "Text"
Me.TabPage1.UseVisualStyleBackColor = true
'
'txtAckNotificationText
'
Me.txtAckNotificationText.AcceptsReturn = true
Me.txtAckNotificationText.Dock = System.Windows.Forms.DockStyle.Fill
Me.txtAckNotificationText.Location = New System.Drawing.Point(3, 3)
Me.txtAckNotificationText.Multiline = true
Me.txtAckNotificationText.Name = "txtAckNotificationText"
Me.txtAckNotificationText.ScrollBars = System.Windows.Forms.ScrollBars.Both
Me.txtAckNotificationText.Size = New System.Drawing.Size(1189, 216)
Me.txtAckNotificationText.TabIndex = 8
Me.txtAckNotificationText.WordWrap = false
'
'Panel4
'
Me.Panel4.Controls.Add(Me.btnAckDefaultText)
Me.Panel4.Dock = System.Windows.Forms.DockStyle.Bottom
Me.Panel4.Location = New System.Drawing.Point(3, 219)
Me.Panel4.Name = "Panel4"
Me.Panel4.Size = New System.Drawing.Size(1189, 35)
Me.Panel4.TabIndex = 9
'
'btnAckDefaultText
'
Me.btnAckDefaultText.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
Me.btnAckDefaultText.Location = New System.Drawing.Point(3, 5)
Me.btnAckDefaultText.Name = "btnAckDefaultText"
Me.btnAckDefaultText.Size = New System.Drawing.Size(122, 27)
Me.btnAckDefaultText.TabIndex = 0
Me.btnAckDefaultText.Text = "Reset to default"
Me.btnAckDefaultText.UseVisualStyleBackColor = true
AddHandler Me.btnAckDefaultText.Click, AddressOf Me.btnAckDefaultText_Click
'
'TabPage4
'
Me.TabPage4.Controls.Add(Me.txtAckNotificationHTML)
Me.TabPage4.Controls.Add(Me.Panel5)
Me.TabPage4.Location = New System.Drawing.Point(4, 24)
Me.TabPage4.Name = "TabPage4"
Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
Me.TabPage4.Size = New System.Drawing.Size(1195, 257)
Me.TabPage4.TabIndex = 1
Me.TabPage4.Text = "HTML"
Me.TabPage4.UseVisualStyleBackColor = true
'
'txtAckNotificationHTML
'
Me.txtAckNotificationHTML.Dock = System.Windows.Forms.DockStyle.Fill
Me.txtAckNotificationHTML.Location = New System.Drawing.Point(3, 3)
Me.txtAckNotificationHTML.Multiline = true
Me.txtAckNotificationHTML.Name = "txtAckNotificationHTML"
Me.txtAckNotificationHTML.ScrollBars = System.Windows.Forms.ScrollBars.Both
Me.txtAckNotificationHTML.Size = New System.Drawing.Size(1189, 216)
Me.txtAckNotificationHTML.TabIndex = 0
Me.txtAckNotificationHTML.WordWrap = false
'
'Panel5
'
Me.Panel5.Controls.Add(Me.btnAckDefaultHTML)
Me.Panel5.Dock = System.Windows.Forms.DockStyle.Bottom
Me.Panel5.Location = New System.Drawing.Point(3, 219)
Me.Panel5.Name = "Panel5"
Me.Panel5.Size = New System.Drawing.Size(1189, 35)
Me.Panel5.TabIndex = 1
'
'btnAckDefaultHTML
'
Me.btnAckDefaultHTML.Anchor = System.Windows.Forms.AnchorStyles.Left
Me.btnAckDefaultHTML.Location = New System.Drawing.Point(3, 5)
Me.btnAckDefaultHTML.Name = "btnAckDefaultHTML"
Me.btnAckDefaultHTML.Size = New System.Drawing.Size(122, 27)
Me.btnAckDefaultHTML.TabIndex = 0
Me.btnAckDefaultHTML.Text = "Reset to default"
Me.btnAckDefaultHTML.UseVisualStyleBackColor = true
AddHandler Me.btnAckDefaultHTML.Click, AddressOf Me.btnAckDefaultHTML_Click
'
'TableLayoutPanel2
'
Me.TableLayoutPanel2.Anchor = System.Windows.Forms.AnchorStyles.Left
Me.TableLayoutPanel2.ColumnCount = 2
Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 797!))
Me.TableLayoutPanel2.Controls.Add(Me.Label11, 0, 2)
Me.TableLayoutPanel2.Controls.Add(Me.Label12, 0, 0)
Me.TableLayoutPanel2.Controls.Add(Me.txtAckNotificationTo, 1, 1)
Me.TableLayoutPanel2.Controls.Add(Me.txtAckNotificationSubject, 1, 2)
Me.TableLayoutPanel2.Controls.Add(Me.Label13, 0, 1)
Me.TableLayoutPanel2.Controls.Add(Me.txtAckNotificationFrom, 1, 0)
Me.TableLayoutPanel2.Location = New System.Drawing.Point(17, 58)
Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
Me.TableLayoutPanel2.RowCount = 3
Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
Me.TableLayoutPanel2.Size = New System.Drawing.Size(878, 102)
Me.TableLayoutPanel2.TabIndex = 8
'
'Label11
'
Me.Label11.Anchor = System.Windows.Forms.AnchorStyles.Right
Me.Label11.AutoSize = true
Me.Label11.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Bold)
Me.Label11.Location = New System.Drawing.Point(29, 77)
Me.Label11.Name = "Label11"
Me.Label11.Size = New System.Drawing.Size(49, 15)
Me.Label11.TabIndex = 6
Me.Label11.Text = "Subject"
'
'Label12
'
Me.Label12.Anchor = System.Windows.Forms.AnchorStyles.Right
Me.Label12.AutoSize = true
Me.Label12.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Bold)
Me.Label12.Location = New System.Drawing.Point(42, 9)
Me.Label12.Name = "Label12"
Me.Label12.Size = New System.Drawing.Size(36, 15)
Me.Label12.TabIndex = 4
Me.Label12.Text = "From"
'
'txtAckNotificationTo
'
Me.txtAckNotificationTo.Dock = System.Windows.Forms.DockStyle.Fill
Me.txtAckNotificationTo.Location = New System.Drawing.Point(84, 37)
Me.txtAckNotificationTo.Name = "txtAckNotificationTo"
Me.txtAckNotificationTo.Size = New System.Drawing.Size(791, 23)
Me.txtAckNotificationTo.TabIndex = 2
'
'txtAckNotificationSubject
'
Me.txtAckNotificationSubject.Dock = System.Windows.Forms.DockStyle.Fill
Me.txtAckNotificationSubject.Location = New System.Drawing.Point(84, 71)
Me.txtAckNotificationSubject.Name = "txtAckNotificationSubject"
Me.txtAckNotificationSubject.Size = New System.Drawing.Size(791, 23)
Me.txtAckNotificationSubject.TabIndex = 3
'
'Label13
'
Me.Label13.Anchor = System.Windows.Forms.AnchorStyles.Right
Me.Label13.AutoSize = true
Me.Label13.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Bold)
Me.Label13.Location = New System.Drawing.Point(58, 43)
Me.Label13.Name = "Label13"
Me.Label13.Size = New System.Drawing.Size(20, 15)
Me.Label13.TabIndex = 5
Me.Label13.Text = "To"
'
'txtAckNotificationFrom
'
Me.txtAckNotificationFrom.Dock = System.Windows.Forms.DockStyle.Fill
Me.txtAckNotificationFrom.Location = New System.Drawing.Point(84, 3)
Me.txtAckNotificationFrom.Name = "txtAckNotificationFrom"
Me.txtAckNotificationFrom.Size = New System.Drawing.Size(791, 23)
Me.txtAckNotificationFrom.TabIndex = 1
'
'cbAckNotificationEnabled
'
Me.cbAckNotificationEnabled.AutoSize = true
Me.cbAckNotificationEnabled.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Bold)
Me.cbAckNotificationEnabled.Location = New System.Drawing.Point(17, 23)
Me.cbAckNotificationEnabled.Name = "cbAckNotificationEnabled"
Me.cbAckNotificationEnabled.Size = New System.Drawing.Size(309, 19)
Me.cbAckNotificationEnabled.TabIndex = 1
Me.cbAckNotificationEnabled.Text = "Enable acknowledgement notifications for this rule"
Me.cbAckNotificationEnabled.UseVisualStyleBackColor = true
'
'RulesDataGridView
'
Me.RulesDataGridView.AllowDrop = true
Me.RulesDataGridView.AllowMultiRowDrag = true
Me.RulesDataGridView.AllowUserToAddRows = false
Me.RulesDataGridView.AllowUserToDeleteRows = false
Me.RulesDataGridView.AllowUserToResizeColumns = false
Me.RulesDataGridView.AllowUserToResizeRows = false
Me.RulesDataGridView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
Me.RulesDataGridView.AutoGenerateColumns = false
Me.RulesDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
Me.RulesDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.RuleNameTextBoxColumn, Me.RuleDescriptionTextBoxColumn})
Me.RulesDataGridView.Location = New System.Drawing.Point(9, 127)
Me.RulesDataGridView.Name = "RulesDataGridView"
Me.RulesDataGridView.RowHeadersVisible = false
Me.RulesDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
Me.RulesDataGridView.Size = New System.Drawing.Size(1199, 145)
Me.RulesDataGridView.TabIndex = 39
'
'RuleNameTextBoxColumn
'
Me.RuleNameTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
Me.RuleNameTextBoxColumn.DataPropertyName = "Name"
Me.RuleNameTextBoxColumn.HeaderText = "Name"
Me.RuleNameTextBoxColumn.Name = "RuleNameTextBoxColumn"
Me.RuleNameTextBoxColumn.Width = 64
'
'RuleDescriptionTextBoxColumn
'
Me.RuleDescriptionTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
Me.RuleDescriptionTextBoxColumn.DataPropertyName = "Description"
Me.RuleDescriptionTextBoxColumn.HeaderText = "Description"
Me.RuleDescriptionTextBoxColumn.Name = "RuleDescriptionTextBoxColumn"
'
'chkbAlarms
'
Me.chkbAlarms.AutoSize = true
Me.chkbAlarms.Font = New System.Drawing.Font("Segoe UI", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
Me.chkbAlarms.Location = New System.Drawing.Point(9, 46)
Me.chkbAlarms.Name = "chkbAlarms"
Me.chkbAlarms.Size = New System.Drawing.Size(200, 25)
Me.chkbAlarms.TabIndex = 45
Me.chkbAlarms.Text = "Enable Rules and Alarms"
Me.chkbAlarms.UseVisualStyleBackColor = true
AddHandler Me.chkbAlarms.CheckedChanged, AddressOf Me.chkbAlarms_CheckedChanged
'
'chkbRecalculateAlarmsOnEdit
'
Me.chkbRecalculateAlarmsOnEdit.AutoSize = true
Me.chkbRecalculateAlarmsOnEdit.Font = New System.Drawing.Font("Segoe UI", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
Me.chkbRecalculateAlarmsOnEdit.Location = New System.Drawing.Point(9, 71)
Me.chkbRecalculateAlarmsOnEdit.Name = "chkbRecalculateAlarmsOnEdit"
Me.chkbRecalculateAlarmsOnEdit.Size = New System.Drawing.Size(284, 25)
Me.chkbRecalculateAlarmsOnEdit.TabIndex = 46
Me.chkbRecalculateAlarmsOnEdit.Text = "Recalculate Rules and Alarms on edit"
Me.chkbRecalculateAlarmsOnEdit.UseVisualStyleBackColor = true
AddHandler Me.chkbRecalculateAlarmsOnEdit.CheckedChanged, AddressOf Me.chkbRecalculateAlarmsOnEdit_CheckedChanged
'
'RulesFileEditor
'
Me.AutoScaleDimensions = New System.Drawing.SizeF(7!, 15!)
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
Me.Controls.Add(Me.chkbRecalculateAlarmsOnEdit)
Me.Controls.Add(Me.chkbAlarms)
Me.Controls.Add(Me.pnlBottomControls)
Me.Controls.Add(Me.RulesToolStrip)
Me.Controls.Add(Me.RulesDataGridView)
Me.Controls.Add(Me.Label7)
Me.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
Me.MinimumSize = New System.Drawing.Size(1223, 802)
Me.Name = "RulesFileEditor"
Me.Size = New System.Drawing.Size(1223, 802)
CType(Me.RulesBindingSource,System.ComponentModel.ISupportInitialize).EndInit
Me.RulesToolStrip.ResumeLayout(false)
Me.RulesToolStrip.PerformLayout
CType(Me.RuleDetailsBindingSource,System.ComponentModel.ISupportInitialize).EndInit
Me.pnlBottomControls.ResumeLayout(false)
Me.TabControl1.ResumeLayout(false)
Me.tbProperties.ResumeLayout(false)
Me.tbProperties.PerformLayout
Me.tbEmailNotifications.ResumeLayout(false)
Me.tbEmailNotifications.PerformLayout
Me.TabControl2.ResumeLayout(false)
Me.TabPage2.ResumeLayout(false)
Me.TabPage2.PerformLayout
Me.Panel2.ResumeLayout(false)
Me.TabPage3.ResumeLayout(false)
Me.TabPage3.PerformLayout
Me.Panel3.ResumeLayout(false)
Me.TableLayoutPanel1.ResumeLayout(false)
Me.TableLayoutPanel1.PerformLayout
Me.tbAckNotifications.ResumeLayout(false)
Me.tbAckNotifications.PerformLayout
Me.TabControl3.ResumeLayout(false)
Me.TabPage1.ResumeLayout(false)
Me.TabPage1.PerformLayout
Me.Panel4.ResumeLayout(false)
Me.TabPage4.ResumeLayout(false)
Me.TabPage4.PerformLayout
Me.Panel5.ResumeLayout(false)
Me.TableLayoutPanel2.ResumeLayout(false)
Me.TableLayoutPanel2.PerformLayout
CType(Me.RulesDataGridView,System.ComponentModel.ISupportInitialize).EndInit
Me.ResumeLayout(false)
Me.PerformLayout

End Sub
    Friend WithEvents RulesBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents RulesDataGridView As QW6Admin.DataGridViewEx
    Friend WithEvents RulesToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents SaveToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AddNewToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents InsertNewToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents InsertNewAfterToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CopyToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PasteToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents DeleteToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LoadToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents LoadDefaultToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents HelpToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RuleNameTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RuleDescriptionTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RuleDescriptionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents RuleZoneComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents RuleConditionComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents RuleMaxTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents RuleMinTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents RuleCodeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents RuleDetailsBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents UndoToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents pnlBottomControls As System.Windows.Forms.Panel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tbProperties As System.Windows.Forms.TabPage
    Friend WithEvents tbEmailNotifications As System.Windows.Forms.TabPage
    Friend WithEvents cbNotificationEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtNotificationText As System.Windows.Forms.TextBox
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents txtNotificationHTML As System.Windows.Forms.TextBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnDefaultText As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnDefaultHTML As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtNotificationFrom As System.Windows.Forms.TextBox
    Friend WithEvents txtNotificationTo As System.Windows.Forms.TextBox
    Friend WithEvents txtNotificationSubject As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cbRequireAcknowledgement As System.Windows.Forms.CheckBox
    Friend WithEvents tbAckNotifications As System.Windows.Forms.TabPage
    Friend WithEvents TabControl3 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents txtAckNotificationText As System.Windows.Forms.TextBox
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents btnAckDefaultText As System.Windows.Forms.Button
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents txtAckNotificationHTML As System.Windows.Forms.TextBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents btnAckDefaultHTML As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtAckNotificationTo As System.Windows.Forms.TextBox
    Friend WithEvents txtAckNotificationSubject As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtAckNotificationFrom As System.Windows.Forms.TextBox
    Friend WithEvents cbAckNotificationEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents chkbAlarms As System.Windows.Forms.CheckBox
    Friend WithEvents chkbRecalculateAlarmsOnEdit As System.Windows.Forms.CheckBox

End Class
