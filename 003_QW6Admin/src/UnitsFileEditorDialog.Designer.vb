<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UnitsFileEditorDialog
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
        components = New ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UnitsFileEditorDialog))
        UnitsFileEditor1 = New UnitsFileEditor()
        SuspendLayout()
        ' 
        ' UnitsFileEditor1
        ' 
        UnitsFileEditor1.CopyItemButtonEnabled = True
        UnitsFileEditor1.DeleteItemButtonEnabled = True
        UnitsFileEditor1.Dock = DockStyle.Fill
        UnitsFileEditor1.Font = New Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        UnitsFileEditor1.Location = New Point(2, 2)
        UnitsFileEditor1.MoveDownButtonEnabled = True
        UnitsFileEditor1.MoveUpButtonEnabled = True
        UnitsFileEditor1.Name = "UnitsFileEditor1"
        UnitsFileEditor1.NewItemAfterButtonEnabled = True
        UnitsFileEditor1.NewItemBeforeButtonEnabled = True
        UnitsFileEditor1.NewItemButtonEnabled = True
        UnitsFileEditor1.PasteItemButtonEnabled = True
        UnitsFileEditor1.Size = New Size(835, 529)
        UnitsFileEditor1.TabIndex = 29
        ' 
        ' UnitsFileEditorDialog
        ' 
        AutoScaleDimensions = New SizeF(96F, 96F)
        AutoScaleMode = AutoScaleMode.Dpi
        ClientSize = New Size(839, 533)
        Controls.Add(UnitsFileEditor1)
        Font = New Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        MinimizeBox = False
        Name = "UnitsFileEditorDialog"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Style.MdiChild.IconHorizontalAlignment = HorizontalAlignment.Center
        Style.MdiChild.IconVerticalAlignment = VisualStyles.VerticalAlignment.Center
        Text = "Units of Measure"
        ResumeLayout(False)
    End Sub

    Friend WithEvents UnitsFileEditor1 As UnitsFileEditor
End Class
