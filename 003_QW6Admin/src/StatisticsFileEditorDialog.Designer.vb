<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StatisticsFileEditorDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StatisticsFileEditorDialog))
        StatisticsEditor1 = New QW6Admin.StatisticsEditor()
        SuspendLayout()
        ' 
        ' StatisticsEditor1
        ' 
        StatisticsEditor1.AutoSize = True
        StatisticsEditor1.Dock = DockStyle.Fill
        StatisticsEditor1.Location = New Point(2, 2)
        StatisticsEditor1.Margin = New Padding(3, 4, 3, 4)
        StatisticsEditor1.Name = "StatisticsEditor1"
        StatisticsEditor1.Size = New Size(948, 648)
        StatisticsEditor1.TabIndex = 52
        ' 
        ' StatisticsFileEditorDialog
        ' 
        AutoScaleDimensions = New SizeF(7F, 17F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(952, 652)
        Controls.Add(StatisticsEditor1)
        Font = New Font("Segoe UI", 9.75F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        FormBorderStyle = FormBorderStyle.FixedDialog
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        Margin = New Padding(3, 4, 3, 4)
        MaximizeBox = False
        MinimizeBox = False
        Name = "StatisticsFileEditorDialog"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Style.MdiChild.IconHorizontalAlignment = HorizontalAlignment.Center
        Style.MdiChild.IconVerticalAlignment = VisualStyles.VerticalAlignment.Center
        Text = "Statistics"
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents StatisticsEditor1 As StatisticsEditor
End Class
