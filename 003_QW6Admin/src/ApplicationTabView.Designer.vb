Partial Class ApplicationTabView
    Inherits System.Windows.Forms.TabPage

    Friend WithEvents CompositeApplicationEditor1 As QW6Admin.CompositeApplicationEditor
    Private Sub InitializeComponent()
        Me.CompositeApplicationEditor1 = New QW6Admin.CompositeApplicationEditor()
        Me.SuspendLayout()
        '
        'CompositeApplicationEditor1
        '
        Me.CompositeApplicationEditor1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CompositeApplicationEditor1.Location = New System.Drawing.Point(0, 0)
        Me.CompositeApplicationEditor1.Name = "CompositeApplicationEditor1"
        Me.CompositeApplicationEditor1.Size = New System.Drawing.Size(200, 92)
        Me.CompositeApplicationEditor1.TabIndex = 0
        Me.CompositeApplicationEditor1.ViewModel = Nothing
        '
        'ApplicationTabView
        '
        Me.Controls.Add(Me.CompositeApplicationEditor1)
        Me.Padding = New System.Windows.Forms.Padding(0, 0, 0, 0)
        Me.Margin = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.ResumeLayout(False)
        Me.BorderStyle = System.Windows.Forms.BorderStyle.None
    End Sub

End Class
