<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BeginView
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
        Me.BeginViewToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ListViewLargeImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.BeginViewContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.OpenToolStripContextMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuToolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.RemoveToolStripContextMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BeginItemsListView = New QW6Admin.ListViewEx()
        Me.BeginViewContextMenuStrip.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListViewLargeImageList
        '
        Me.ListViewLargeImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ListViewLargeImageList.ImageSize = New System.Drawing.Size(32, 32)
        Me.ListViewLargeImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'BeginViewContextMenuStrip
        '
        Me.BeginViewContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripContextMenuItem, Me.ContextMenuToolStripSeparator, Me.RemoveToolStripContextMenuItem})
        Me.BeginViewContextMenuStrip.Name = "BeginViewContextMenuStrip"
        Me.BeginViewContextMenuStrip.Size = New System.Drawing.Size(118, 54)
        '
        'OpenToolStripContextMenuItem
        '
        Me.OpenToolStripContextMenuItem.Image = Global.QW6Admin.My.Resources.Resources.arrow_open_16xLG
        Me.OpenToolStripContextMenuItem.Name = "OpenToolStripContextMenuItem"
        Me.OpenToolStripContextMenuItem.Size = New System.Drawing.Size(117, 22)
        Me.OpenToolStripContextMenuItem.Text = "Open"
        '
        'ContextMenuToolStripSeparator
        '
        Me.ContextMenuToolStripSeparator.Name = "ContextMenuToolStripSeparator"
        Me.ContextMenuToolStripSeparator.Size = New System.Drawing.Size(114, 6)
        '
        'RemoveToolStripContextMenuItem
        '
        Me.RemoveToolStripContextMenuItem.Image = Global.QW6Admin.My.Resources.Resources.action_Cancel_16xLG
        Me.RemoveToolStripContextMenuItem.Name = "RemoveToolStripContextMenuItem"
        Me.RemoveToolStripContextMenuItem.Size = New System.Drawing.Size(117, 22)
        Me.RemoveToolStripContextMenuItem.Text = "Remove"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BackgroundImage = Global.QW6Admin.My.Resources.Resources.qw6banner
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(694, 66)
        Me.Panel1.TabIndex = 50
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(280, 21)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(205, 24)
        Me.Label1.TabIndex = 50
        Me.Label1.Text = "Quality Window Administration"
        '
        'BeginItemsListView
        '
        Me.BeginItemsListView.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.BeginItemsListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BeginItemsListView.HideSelection = False
        Me.BeginItemsListView.Location = New System.Drawing.Point(0, 66)
        Me.BeginItemsListView.MultiSelect = False
        Me.BeginItemsListView.Name = "BeginItemsListView"
        Me.BeginItemsListView.Size = New System.Drawing.Size(694, 691)
        Me.BeginItemsListView.TabIndex = 51
        Me.BeginItemsListView.TooltipEnabled = False
        Me.BeginItemsListView.UseCompatibleStateImageBehavior = False
        '
        'BeginView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.BeginItemsListView)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "BeginView"
        Me.Size = New System.Drawing.Size(694, 757)
        Me.BeginViewContextMenuStrip.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BeginViewToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ListViewLargeImageList As System.Windows.Forms.ImageList
    Friend WithEvents BeginViewContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents OpenToolStripContextMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuToolStripSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RemoveToolStripContextMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BeginItemsListView As ListViewEx

End Class
