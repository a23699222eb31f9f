<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UndoStackDialog
  Inherits System.Windows.Forms.Form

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
    Me.Label1 = New System.Windows.Forms.Label()
    Me.UndoStackDataGridView = New System.Windows.Forms.DataGridView()
    Me.ComponentTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
    Me.PropNameTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
    Me.PropValueTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
    CType(Me.UndoStackDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'Label1
    '
    Me.Label1.BackColor = System.Drawing.SystemColors.ActiveCaption
    Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
    Me.Label1.ForeColor = System.Drawing.SystemColors.WindowText
    Me.Label1.Location = New System.Drawing.Point(0, 0)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(421, 23)
    Me.Label1.TabIndex = 3
    Me.Label1.Text = "Undo List"
    Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'UndoStackDataGridView
    '
    Me.UndoStackDataGridView.AllowUserToAddRows = False
    Me.UndoStackDataGridView.AllowUserToDeleteRows = False
    Me.UndoStackDataGridView.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.UndoStackDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
    Me.UndoStackDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ComponentTextBoxColumn, Me.PropNameTextBoxColumn, Me.PropValueTextBoxColumn})
    Me.UndoStackDataGridView.Dock = System.Windows.Forms.DockStyle.Fill
    Me.UndoStackDataGridView.Location = New System.Drawing.Point(0, 23)
    Me.UndoStackDataGridView.Name = "UndoStackDataGridView"
    Me.UndoStackDataGridView.RowHeadersVisible = False
    Me.UndoStackDataGridView.Size = New System.Drawing.Size(421, 386)
    Me.UndoStackDataGridView.TabIndex = 4
    '
    'ComponentTextBoxColumn
    '
    Me.ComponentTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
    Me.ComponentTextBoxColumn.DataPropertyName = "Component"
    Me.ComponentTextBoxColumn.HeaderText = "Source"
    Me.ComponentTextBoxColumn.Name = "ComponentTextBoxColumn"
    Me.ComponentTextBoxColumn.Width = 66
    '
    'PropNameTextBoxColumn
    '
    Me.PropNameTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
    Me.PropNameTextBoxColumn.DataPropertyName = "PropertyName"
    Me.PropNameTextBoxColumn.HeaderText = "Change"
    Me.PropNameTextBoxColumn.Name = "PropNameTextBoxColumn"
    Me.PropNameTextBoxColumn.Width = 69
    '
    'PropValueTextBoxColumn
    '
    Me.PropValueTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
    Me.PropValueTextBoxColumn.DataPropertyName = "OldValue"
    Me.PropValueTextBoxColumn.HeaderText = "Old Value"
    Me.PropValueTextBoxColumn.Name = "PropValueTextBoxColumn"
    Me.PropValueTextBoxColumn.Width = 78
    '
    'UndoStackDialog
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(421, 409)
    Me.Controls.Add(Me.UndoStackDataGridView)
    Me.Controls.Add(Me.Label1)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "UndoStackDialog"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Undo"
    CType(Me.UndoStackDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents UndoStackDataGridView As System.Windows.Forms.DataGridView
	Friend WithEvents ComponentTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents PropNameTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents PropValueTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
