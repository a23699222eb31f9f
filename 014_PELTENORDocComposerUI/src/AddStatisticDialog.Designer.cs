namespace PELTENOR.DocComposer.UI
{
    partial class AddStatisticDialog
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.ButtonOk = new System.Windows.Forms.Button();
            this.ButtonCancel = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this.ListVariables = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader6 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader7 = new System.Windows.Forms.ColumnHeader();
            this.TextFilterVariables = new System.Windows.Forms.TextBox();
            this.ListStatistics = new System.Windows.Forms.ListView();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.TextFilterStatistics = new System.Windows.Forms.TextBox();
            this.horizontalLine2 = new PELTENOR.DocComposer.UI.Controls.HorizontalLine();
            this.horizontalLine1 = new PELTENOR.DocComposer.UI.Controls.HorizontalLine();
            this.flowFormatting = new System.Windows.Forms.FlowLayoutPanel();
            this.btnApplyFormat = new System.Windows.Forms.Button();
            this.btnEditFormat = new System.Windows.Forms.Button();
            this.btnClearFormat = new System.Windows.Forms.Button();
            this.lblFormat = new System.Windows.Forms.Label();
            this.flowFormatting.SuspendLayout();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(3, 11);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(144, 21);
            this.label1.TabIndex = 4;
            this.label1.Text = "Choose a Statistic";
            // 
            // ButtonOk
            // 
            this.ButtonOk.Location = new System.Drawing.Point(783, 304);
            this.ButtonOk.Name = "ButtonOk";
            this.ButtonOk.Size = new System.Drawing.Size(108, 34);
            this.ButtonOk.TabIndex = 6;
            this.ButtonOk.Text = "Add to document";
            this.ButtonOk.UseVisualStyleBackColor = true;
            this.ButtonOk.Click += new System.EventHandler(this.ButtonOk_Click);
            // 
            // ButtonCancel
            // 
            this.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.ButtonCancel.Location = new System.Drawing.Point(897, 304);
            this.ButtonCancel.Name = "ButtonCancel";
            this.ButtonCancel.Size = new System.Drawing.Size(108, 34);
            this.ButtonCancel.TabIndex = 7;
            this.ButtonCancel.Text = "Cancel";
            this.ButtonCancel.UseVisualStyleBackColor = true;
            this.ButtonCancel.Click += new System.EventHandler(this.ButtonCancel_Click);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label2.Location = new System.Drawing.Point(489, 11);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(146, 21);
            this.label2.TabIndex = 9;
            this.label2.Text = "Choose a Variable";
            // 
            // ListVariables
            // 
            this.ListVariables.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader5,
            this.columnHeader3,
            this.columnHeader6,
            this.columnHeader7});
            this.ListVariables.Cursor = System.Windows.Forms.Cursors.Hand;
            this.ListVariables.FullRowSelect = true;
            this.ListVariables.GridLines = true;
            this.ListVariables.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.ListVariables.HideSelection = false;
            this.ListVariables.Location = new System.Drawing.Point(493, 71);
            this.ListVariables.MultiSelect = false;
            this.ListVariables.Name = "ListVariables";
            this.ListVariables.Size = new System.Drawing.Size(512, 196);
            this.ListVariables.TabIndex = 11;
            this.ListVariables.UseCompatibleStateImageBehavior = false;
            this.ListVariables.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "V#";
            // 
            // columnHeader5
            // 
            this.columnHeader5.Text = "Type";
            this.columnHeader5.Width = 70;
            // 
            // columnHeader3
            // 
            this.columnHeader3.Text = "Name";
            this.columnHeader3.Width = 200;
            // 
            // columnHeader6
            // 
            this.columnHeader6.Text = "Units";
            this.columnHeader6.Width = 100;
            // 
            // columnHeader7
            // 
            this.columnHeader7.Text = "Decimals";
            this.columnHeader7.Width = 70;
            // 
            // TextFilterVariables
            // 
            this.TextFilterVariables.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.TextFilterVariables.Location = new System.Drawing.Point(493, 43);
            this.TextFilterVariables.Name = "TextFilterVariables";
            this.TextFilterVariables.Size = new System.Drawing.Size(512, 22);
            this.TextFilterVariables.TabIndex = 10;
            this.TextFilterVariables.TextChanged += new System.EventHandler(this.TextFilterVariables_TextChanged);
            // 
            // ListStatistics
            // 
            this.ListStatistics.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader2,
            this.columnHeader4});
            this.ListStatistics.Cursor = System.Windows.Forms.Cursors.Hand;
            this.ListStatistics.FullRowSelect = true;
            this.ListStatistics.GridLines = true;
            this.ListStatistics.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.ListStatistics.HideSelection = false;
            this.ListStatistics.Location = new System.Drawing.Point(6, 71);
            this.ListStatistics.MultiSelect = false;
            this.ListStatistics.Name = "ListStatistics";
            this.ListStatistics.Size = new System.Drawing.Size(459, 196);
            this.ListStatistics.TabIndex = 13;
            this.ListStatistics.UseCompatibleStateImageBehavior = false;
            this.ListStatistics.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "Abbreviation";
            this.columnHeader2.Width = 146;
            // 
            // columnHeader4
            // 
            this.columnHeader4.Text = "Description";
            this.columnHeader4.Width = 308;
            // 
            // TextFilterStatistics
            // 
            this.TextFilterStatistics.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.TextFilterStatistics.Location = new System.Drawing.Point(6, 43);
            this.TextFilterStatistics.Name = "TextFilterStatistics";
            this.TextFilterStatistics.Size = new System.Drawing.Size(459, 22);
            this.TextFilterStatistics.TabIndex = 12;
            this.TextFilterStatistics.TextChanged += new System.EventHandler(this.TextFilterStatistics_TextChanged);
            // 
            // horizontalLine2
            // 
            this.horizontalLine2.Location = new System.Drawing.Point(493, 35);
            this.horizontalLine2.Name = "horizontalLine2";
            this.horizontalLine2.Size = new System.Drawing.Size(512, 2);
            this.horizontalLine2.TabIndex = 8;
            this.horizontalLine2.Text = "horizontalLine2";
            // 
            // horizontalLine1
            // 
            this.horizontalLine1.Location = new System.Drawing.Point(7, 35);
            this.horizontalLine1.Name = "horizontalLine1";
            this.horizontalLine1.Size = new System.Drawing.Size(458, 2);
            this.horizontalLine1.TabIndex = 3;
            this.horizontalLine1.Text = "horizontalLine1";
            // 
            // flowFormatting
            // 
            this.flowFormatting.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.flowFormatting.Controls.Add(this.btnApplyFormat);
            this.flowFormatting.Controls.Add(this.btnEditFormat);
            this.flowFormatting.Controls.Add(this.btnClearFormat);
            this.flowFormatting.Controls.Add(this.lblFormat);
            this.flowFormatting.Location = new System.Drawing.Point(7, 301);
            this.flowFormatting.Name = "flowFormatting";
            this.flowFormatting.Size = new System.Drawing.Size(770, 39);
            this.flowFormatting.TabIndex = 14;
            // 
            // btnApplyFormat
            // 
            this.btnApplyFormat.Location = new System.Drawing.Point(3, 3);
            this.btnApplyFormat.Name = "btnApplyFormat";
            this.btnApplyFormat.Size = new System.Drawing.Size(108, 34);
            this.btnApplyFormat.TabIndex = 7;
            this.btnApplyFormat.Text = "Apply Formatting";
            this.btnApplyFormat.UseVisualStyleBackColor = true;
            this.btnApplyFormat.Click += new System.EventHandler(this.btnApplyFormat_Click);
            // 
            // btnEditFormat
            // 
            this.btnEditFormat.Location = new System.Drawing.Point(117, 3);
            this.btnEditFormat.Name = "btnEditFormat";
            this.btnEditFormat.Size = new System.Drawing.Size(108, 34);
            this.btnEditFormat.TabIndex = 8;
            this.btnEditFormat.Text = "Edit Formatting";
            this.btnEditFormat.UseVisualStyleBackColor = true;
            this.btnEditFormat.Visible = false;
            this.btnEditFormat.Click += new System.EventHandler(this.btnEditFormat_Click);
            // 
            // btnClearFormat
            // 
            this.btnClearFormat.Location = new System.Drawing.Point(231, 3);
            this.btnClearFormat.Name = "btnClearFormat";
            this.btnClearFormat.Size = new System.Drawing.Size(108, 34);
            this.btnClearFormat.TabIndex = 9;
            this.btnClearFormat.Text = "Clear Formatting";
            this.btnClearFormat.UseVisualStyleBackColor = true;
            this.btnClearFormat.Visible = false;
            this.btnClearFormat.Click += new System.EventHandler(this.btnClearFormat_Click);
            // 
            // lblFormat
            // 
            this.lblFormat.AutoSize = true;
            this.lblFormat.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblFormat.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblFormat.Location = new System.Drawing.Point(345, 0);
            this.lblFormat.Name = "lblFormat";
            this.lblFormat.Size = new System.Drawing.Size(55, 40);
            this.lblFormat.TabIndex = 10;
            this.lblFormat.Text = "[Format]";
            this.lblFormat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lblFormat.Visible = false;
            // 
            // AddStatisticDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.ButtonCancel;
            this.ClientSize = new System.Drawing.Size(1010, 360);
            this.Controls.Add(this.flowFormatting);
            this.Controls.Add(this.ListStatistics);
            this.Controls.Add(this.TextFilterStatistics);
            this.Controls.Add(this.ListVariables);
            this.Controls.Add(this.TextFilterVariables);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.horizontalLine2);
            this.Controls.Add(this.ButtonCancel);
            this.Controls.Add(this.ButtonOk);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.horizontalLine1);
            this.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AddStatisticDialog";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Style.MdiChild.IconHorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Center;
            this.Style.MdiChild.IconVerticalAlignment = System.Windows.Forms.VisualStyles.VerticalAlignment.Center;
            this.Text = "Add Statistic";
            this.flowFormatting.ResumeLayout(false);
            this.flowFormatting.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private PELTENOR.DocComposer.UI.Controls.HorizontalLine horizontalLine1;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button ButtonOk;
        private System.Windows.Forms.Button ButtonCancel;
        private System.Windows.Forms.Label label2;
        private PELTENOR.DocComposer.UI.Controls.HorizontalLine horizontalLine2;
        private System.Windows.Forms.ListView ListVariables;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ColumnHeader columnHeader3;
        private System.Windows.Forms.TextBox TextFilterVariables;
        private System.Windows.Forms.ListView ListStatistics;
        private System.Windows.Forms.ColumnHeader columnHeader2;
        private System.Windows.Forms.ColumnHeader columnHeader4;
        private System.Windows.Forms.TextBox TextFilterStatistics;
        private System.Windows.Forms.ColumnHeader columnHeader5;
        private System.Windows.Forms.ColumnHeader columnHeader6;
        private System.Windows.Forms.ColumnHeader columnHeader7;
        private System.Windows.Forms.FlowLayoutPanel flowFormatting;
        private System.Windows.Forms.Button btnApplyFormat;
        private System.Windows.Forms.Button btnEditFormat;
        private System.Windows.Forms.Button btnClearFormat;
        private System.Windows.Forms.Label lblFormat;
    }
}
