<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class SimpleTextEditor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SimpleTextEditor))
        Me.TextFileEditor1 = New QW6Admin.TextFileEditor()
        Me.SuspendLayout()
        '
        'TextFileEditor1
        '
        Me.TextFileEditor1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextFileEditor1.FileName = Nothing
        Me.TextFileEditor1.Location = New System.Drawing.Point(0, 0)
        Me.TextFileEditor1.MenuStripVisible = True
        Me.TextFileEditor1.Name = "TextFileEditor1"
        Me.TextFileEditor1.Size = New System.Drawing.Size(784, 561)
        Me.TextFileEditor1.StatusStripVisible = True
        Me.TextFileEditor1.TabIndex = 0
        '
        'SimpleTextEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 561)
        Me.Controls.Add(Me.TextFileEditor1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "SimpleTextEditor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "SimpleTextEditor"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TextFileEditor1 As QW6Admin.TextFileEditor
End Class
