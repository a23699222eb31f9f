<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SysInfoDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                CancelLoad()
                DisposeCancellation()

                If components IsNot Nothing Then
                    components.Dispose()
                End If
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
        Dim group20 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("Computer", System.Windows.Forms.HorizontalAlignment.Left)
        Dim group21 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("Hard Disk Drives", System.Windows.Forms.HorizontalAlignment.Left)
        Dim group22 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("Removable Storage", System.Windows.Forms.HorizontalAlignment.Left)
        Dim group23 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("Network Locations", System.Windows.Forms.HorizontalAlignment.Left)
        Dim group24 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("Unknown", System.Windows.Forms.HorizontalAlignment.Left)
        Dim group25 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("Other", System.Windows.Forms.HorizontalAlignment.Left)
        Me.OKButton = New System.Windows.Forms.Button()
        Me.SysInfoListView = New System.Windows.Forms.ListView()
        Me.ItemColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ValueColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SuspendLayout()
        '
        'OKButton
        '
        Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKButton.Location = New System.Drawing.Point(369, 295)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(75, 23)
        Me.OKButton.TabIndex = 0
        Me.OKButton.Text = "OK"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'SysInfoListView
        '
        Me.SysInfoListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SysInfoListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ItemColumnHeader, Me.ValueColumnHeader})
        group20.Header = "Computer"
        group20.Name = "ComputerGroup"
        group21.Header = "Hard Disk Drives"
        group21.Name = "FixedGroup"
        group22.Header = "Removable Storage"
        group22.Name = "RemovableGroup"
        group23.Header = "Network Locations"
        group23.Name = "NetworkGroup"
        group24.Header = "Unknown"
        group24.Name = "UnknownGroup"
        group25.Header = "Other"
        group25.Name = "OtherGroup"
        Me.SysInfoListView.Groups.AddRange(New System.Windows.Forms.ListViewGroup() {group20, group21, group22, group23, group24, group25})
        Me.SysInfoListView.Location = New System.Drawing.Point(12, 12)
        Me.SysInfoListView.Name = "SysInfoListView"
        Me.SysInfoListView.Size = New System.Drawing.Size(432, 277)
        Me.SysInfoListView.TabIndex = 1
        Me.SysInfoListView.UseCompatibleStateImageBehavior = False
        Me.SysInfoListView.View = System.Windows.Forms.View.Details
        '
        'ItemColumnHeader
        '
        Me.ItemColumnHeader.Text = "Item"
        Me.ItemColumnHeader.Width = 32
        '
        'ValueColumnHeader
        '
        Me.ValueColumnHeader.Text = "Value"
        Me.ValueColumnHeader.Width = 396
        '
        'SysInfoDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(456, 330)
        Me.Controls.Add(Me.SysInfoListView)
        Me.Controls.Add(Me.OKButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SysInfoDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "System Information"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents SysInfoListView As System.Windows.Forms.ListView
    Friend WithEvents ItemColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents ValueColumnHeader As System.Windows.Forms.ColumnHeader

End Class
