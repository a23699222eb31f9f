<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExportVariablesDialog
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
        Me.components = New System.ComponentModel.Container()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.ApplyButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.AppsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.AppsDataGridView = New System.Windows.Forms.DataGridView()
        Me.AppTitleDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AppPathDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AddAppButton = New System.Windows.Forms.Button()
        Me.RemoveAppButton = New System.Windows.Forms.Button()
        Me.ClearAppsButton = New System.Windows.Forms.Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.VariablesDataGridView = New System.Windows.Forms.DataGridView()
        Me.VarNumDataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VarNameDataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VarTypeDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RemoveVariableButton = New System.Windows.Forms.Button()
        Me.VariablesBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.SaveBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.ResultsTextBox = New System.Windows.Forms.TextBox()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.AppsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AppsDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VariablesDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VariablesBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.ApplyButton, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.CloseButton, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(466, 469)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'ApplyButton
        '
        Me.ApplyButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ApplyButton.Location = New System.Drawing.Point(3, 3)
        Me.ApplyButton.Name = "ApplyButton"
        Me.ApplyButton.Size = New System.Drawing.Size(67, 23)
        Me.ApplyButton.TabIndex = 0
        Me.ApplyButton.Text = "Apply"
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(76, 3)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(67, 23)
        Me.CloseButton.TabIndex = 1
        Me.CloseButton.Text = "Close"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 157)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(120, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Destination Applications"
        '
        'AppsDataGridView
        '
        Me.AppsDataGridView.AllowUserToAddRows = False
        Me.AppsDataGridView.AllowUserToDeleteRows = False
        Me.AppsDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.AppsDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.AppTitleDataGridViewTextBoxColumn, Me.AppPathDataGridViewTextBoxColumn})
        Me.AppsDataGridView.Location = New System.Drawing.Point(12, 173)
        Me.AppsDataGridView.Name = "AppsDataGridView"
        Me.AppsDataGridView.RowHeadersVisible = False
        Me.AppsDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.AppsDataGridView.Size = New System.Drawing.Size(516, 132)
        Me.AppsDataGridView.TabIndex = 2
        '
        'AppTitleDataGridViewTextBoxColumn
        '
        Me.AppTitleDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.AppTitleDataGridViewTextBoxColumn.DataPropertyName = "Title"
        Me.AppTitleDataGridViewTextBoxColumn.HeaderText = "Title"
        Me.AppTitleDataGridViewTextBoxColumn.Name = "AppTitleDataGridViewTextBoxColumn"
        Me.AppTitleDataGridViewTextBoxColumn.Width = 52
        '
        'AppPathDataGridViewTextBoxColumn
        '
        Me.AppPathDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.AppPathDataGridViewTextBoxColumn.DataPropertyName = "FileName"
        Me.AppPathDataGridViewTextBoxColumn.HeaderText = "Path"
        Me.AppPathDataGridViewTextBoxColumn.Name = "AppPathDataGridViewTextBoxColumn"
        Me.AppPathDataGridViewTextBoxColumn.Width = 54
        '
        'AddAppButton
        '
        Me.AddAppButton.Location = New System.Drawing.Point(534, 173)
        Me.AddAppButton.Name = "AddAppButton"
        Me.AddAppButton.Size = New System.Drawing.Size(75, 23)
        Me.AddAppButton.TabIndex = 3
        Me.AddAppButton.Text = "Add"
        Me.AddAppButton.UseVisualStyleBackColor = True
        '
        'RemoveAppButton
        '
        Me.RemoveAppButton.Location = New System.Drawing.Point(534, 202)
        Me.RemoveAppButton.Name = "RemoveAppButton"
        Me.RemoveAppButton.Size = New System.Drawing.Size(75, 23)
        Me.RemoveAppButton.TabIndex = 4
        Me.RemoveAppButton.Text = "Remove"
        Me.RemoveAppButton.UseVisualStyleBackColor = True
        '
        'ClearAppsButton
        '
        Me.ClearAppsButton.Location = New System.Drawing.Point(534, 231)
        Me.ClearAppsButton.Name = "ClearAppsButton"
        Me.ClearAppsButton.Size = New System.Drawing.Size(75, 23)
        Me.ClearAppsButton.TabIndex = 5
        Me.ClearAppsButton.Text = "Clear"
        Me.ClearAppsButton.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 321)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(597, 23)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 8
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(87, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Source Variables"
        '
        'VariablesDataGridView
        '
        Me.VariablesDataGridView.AllowUserToAddRows = False
        Me.VariablesDataGridView.AllowUserToDeleteRows = False
        Me.VariablesDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.VariablesDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.VarNumDataGridViewTextBoxColumn3, Me.VarNameDataGridViewTextBoxColumn4, Me.VarTypeDataGridViewTextBoxColumn})
        Me.VariablesDataGridView.Location = New System.Drawing.Point(12, 25)
        Me.VariablesDataGridView.Name = "VariablesDataGridView"
        Me.VariablesDataGridView.RowHeadersVisible = False
        Me.VariablesDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.VariablesDataGridView.Size = New System.Drawing.Size(516, 124)
        Me.VariablesDataGridView.TabIndex = 10
        '
        'VarNumDataGridViewTextBoxColumn3
        '
        Me.VarNumDataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.VarNumDataGridViewTextBoxColumn3.DataPropertyName = "VariableNumber"
        Me.VarNumDataGridViewTextBoxColumn3.HeaderText = "V#"
        Me.VarNumDataGridViewTextBoxColumn3.Name = "VarNumDataGridViewTextBoxColumn3"
        Me.VarNumDataGridViewTextBoxColumn3.Width = 46
        '
        'VarNameDataGridViewTextBoxColumn4
        '
        Me.VarNameDataGridViewTextBoxColumn4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.VarNameDataGridViewTextBoxColumn4.DataPropertyName = "Name"
        Me.VarNameDataGridViewTextBoxColumn4.HeaderText = "Name"
        Me.VarNameDataGridViewTextBoxColumn4.Name = "VarNameDataGridViewTextBoxColumn4"
        Me.VarNameDataGridViewTextBoxColumn4.Width = 60
        '
        'VarTypeDataGridViewTextBoxColumn
        '
        Me.VarTypeDataGridViewTextBoxColumn.DataPropertyName = "Type"
        Me.VarTypeDataGridViewTextBoxColumn.HeaderText = "Type"
        Me.VarTypeDataGridViewTextBoxColumn.Name = "VarTypeDataGridViewTextBoxColumn"
        '
        'RemoveVariableButton
        '
        Me.RemoveVariableButton.Location = New System.Drawing.Point(537, 25)
        Me.RemoveVariableButton.Name = "RemoveVariableButton"
        Me.RemoveVariableButton.Size = New System.Drawing.Size(75, 23)
        Me.RemoveVariableButton.TabIndex = 11
        Me.RemoveVariableButton.Text = "Remove"
        Me.RemoveVariableButton.UseVisualStyleBackColor = True
        '
        'SaveBackgroundWorker
        '
        Me.SaveBackgroundWorker.WorkerReportsProgress = True
        '
        'ResultsTextBox
        '
        Me.ResultsTextBox.Location = New System.Drawing.Point(12, 350)
        Me.ResultsTextBox.Multiline = True
        Me.ResultsTextBox.Name = "ResultsTextBox"
        Me.ResultsTextBox.ReadOnly = True
        Me.ResultsTextBox.Size = New System.Drawing.Size(597, 110)
        Me.ResultsTextBox.TabIndex = 12
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn1.DataPropertyName = "Title"
        Me.DataGridViewTextBoxColumn1.HeaderText = "Title"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn2.DataPropertyName = "FileName"
        Me.DataGridViewTextBoxColumn2.HeaderText = "Path"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn3.DataPropertyName = "VariableNumber"
        Me.DataGridViewTextBoxColumn3.HeaderText = "V#"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn4.DataPropertyName = "VariableName"
        Me.DataGridViewTextBoxColumn4.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.DataPropertyName = "Type"
        Me.DataGridViewTextBoxColumn5.HeaderText = "Type"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        '
        'ExportVariablesDialog
        '
        Me.AcceptButton = Me.ApplyButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(624, 510)
        Me.Controls.Add(Me.ResultsTextBox)
        Me.Controls.Add(Me.RemoveVariableButton)
        Me.Controls.Add(Me.VariablesDataGridView)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.ClearAppsButton)
        Me.Controls.Add(Me.RemoveAppButton)
        Me.Controls.Add(Me.AddAppButton)
        Me.Controls.Add(Me.AppsDataGridView)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ExportVariablesDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Export Variables"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.AppsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AppsDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VariablesDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VariablesBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents ApplyButton As Button
    Friend WithEvents CloseButton As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents AppsBindingSource As BindingSource
    Friend WithEvents AppsDataGridView As DataGridView
    Friend WithEvents AddAppButton As Button
    Friend WithEvents RemoveAppButton As Button
    Friend WithEvents ClearAppsButton As Button
    Friend WithEvents AppTitleDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents AppPathDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As DataGridViewTextBoxColumn
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents Label2 As Label
    Friend WithEvents VariablesDataGridView As DataGridView
    Friend WithEvents RemoveVariableButton As Button
    Friend WithEvents VariablesBindingSource As BindingSource
    Friend WithEvents VarNumDataGridViewTextBoxColumn3 As DataGridViewTextBoxColumn
    Friend WithEvents VarNameDataGridViewTextBoxColumn4 As DataGridViewTextBoxColumn
    Friend WithEvents VarTypeDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As DataGridViewTextBoxColumn
    Friend WithEvents SaveBackgroundWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents ResultsTextBox As TextBox
End Class
