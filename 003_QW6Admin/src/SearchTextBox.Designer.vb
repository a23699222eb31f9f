Imports System.ComponentModel
Imports System.Drawing

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SearchTextBox
    Inherits System.Windows.Forms.TextBox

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
        Me.ClearSearchLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'ClearSearchLabel
        '
        Me.ClearSearchLabel.AutoSize = True
        Me.ClearSearchLabel.BackColor = System.Drawing.Color.Transparent
        Me.ClearSearchLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearSearchLabel.Dock = System.Windows.Forms.DockStyle.Right
        Me.ClearSearchLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ClearSearchLabel.ForeColor = System.Drawing.Color.Gray
        Me.ClearSearchLabel.Location = New System.Drawing.Point(0, 0)
        Me.ClearSearchLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.ClearSearchLabel.Name = "ClearSearchLabel"
        Me.ClearSearchLabel.Padding = New System.Windows.Forms.Padding(2)
        Me.ClearSearchLabel.Size = New System.Drawing.Size(100, 23)
        Me.ClearSearchLabel.TabIndex = 0
        Me.ClearSearchLabel.Text = "X"
        Me.ClearSearchLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ClearSearchLabel.UseMnemonic = False
        '
        'SearchTextBox
        '
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ClearSearchLabel As System.Windows.Forms.Label
End Class
