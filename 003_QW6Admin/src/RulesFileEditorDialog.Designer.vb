<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RulesFileEditorDialog
    Inherits Syncfusion.WinForms.Controls.SfForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RulesFileEditorDialog))
        Me.RulesFileEditor1 = New QW6Admin.RulesFileEditor()
        Me.SuspendLayout()
        '
        'RulesFileEditor1
        '
        Me.RulesFileEditor1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RulesFileEditor1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RulesFileEditor1.Location = New System.Drawing.Point(2, 2)
        Me.RulesFileEditor1.Margin = New System.Windows.Forms.Padding(4)
        Me.RulesFileEditor1.MinimumSize = New System.Drawing.Size(1048, 695)
        Me.RulesFileEditor1.Name = "RulesFileEditor1"
        Me.RulesFileEditor1.Size = New System.Drawing.Size(1049, 763)
        Me.RulesFileEditor1.TabIndex = 55
        '
        'RulesFileEditorDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(1053, 767)
        Me.Controls.Add(Me.RulesFileEditor1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(1069, 806)
        Me.Name = "RulesFileEditorDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Style.MdiChild.IconHorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.Style.MdiChild.IconVerticalAlignment = System.Windows.Forms.VisualStyles.VerticalAlignment.Center
        Me.Text = "Rules & Alarms"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents RulesFileEditor1 As QW6Admin.RulesFileEditor
End Class
