namespace PELTENOR.DocComposer.UI
{
    partial class FormattingNumericDialog
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormattingNumericDialog));
            tbSample = new System.Windows.Forms.TextBox();
            label3 = new System.Windows.Forms.Label();
            label5 = new System.Windows.Forms.Label();
            lblDecimalPlaces = new System.Windows.Forms.Label();
            btnCancel = new System.Windows.Forms.Button();
            tbPreview = new System.Windows.Forms.TextBox();
            cbFormat = new System.Windows.Forms.ComboBox();
            groupBox1 = new System.Windows.Forms.GroupBox();
            label7 = new System.Windows.Forms.Label();
            label4 = new System.Windows.Forms.Label();
            gbValueFormat = new System.Windows.Forms.GroupBox();
            tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            tbMissingValue = new System.Windows.Forms.TextBox();
            label6 = new System.Windows.Forms.Label();
            label1 = new System.Windows.Forms.Label();
            fpDecimal = new System.Windows.Forms.FlowLayoutPanel();
            nudDecimalPlaces = new System.Windows.Forms.NumericUpDown();
            cbThousands = new System.Windows.Forms.CheckBox();
            cbLeadingZeros = new System.Windows.Forms.CheckBox();
            lblLeadingZerosPreview = new System.Windows.Forms.Label();
            cbRegionalSettings = new System.Windows.Forms.ComboBox();
            lblFieldName = new System.Windows.Forms.Label();
            btnSave = new System.Windows.Forms.Button();
            groupBox2 = new System.Windows.Forms.GroupBox();
            rbUseSpecificRegionalSettings = new System.Windows.Forms.RadioButton();
            rbUseLocalRegionalSettings = new System.Windows.Forms.RadioButton();
            groupBox1.SuspendLayout();
            gbValueFormat.SuspendLayout();
            tableLayoutPanel1.SuspendLayout();
            flowLayoutPanel1.SuspendLayout();
            fpDecimal.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)nudDecimalPlaces).BeginInit();
            groupBox2.SuspendLayout();
            SuspendLayout();
            // 
            // tbSample
            // 
            resources.ApplyResources(tbSample, "tbSample");
            tbSample.Name = "tbSample";
            // 
            // label3
            // 
            resources.ApplyResources(label3, "label3");
            label3.Name = "label3";
            // 
            // label5
            // 
            resources.ApplyResources(label5, "label5");
            label5.Name = "label5";
            // 
            // lblDecimalPlaces
            // 
            resources.ApplyResources(lblDecimalPlaces, "lblDecimalPlaces");
            lblDecimalPlaces.Name = "lblDecimalPlaces";
            // 
            // btnCancel
            // 
            resources.ApplyResources(btnCancel, "btnCancel");
            btnCancel.Name = "btnCancel";
            btnCancel.UseVisualStyleBackColor = true;
            btnCancel.Click += btnCancel_Click;
            // 
            // tbPreview
            // 
            resources.ApplyResources(tbPreview, "tbPreview");
            tbPreview.Name = "tbPreview";
            // 
            // cbFormat
            // 
            cbFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            cbFormat.FormattingEnabled = true;
            cbFormat.Items.AddRange(new object[] { resources.GetString("cbFormat.Items"), resources.GetString("cbFormat.Items1"), resources.GetString("cbFormat.Items2"), resources.GetString("cbFormat.Items3") });
            resources.ApplyResources(cbFormat, "cbFormat");
            cbFormat.Name = "cbFormat";
            // 
            // groupBox1
            // 
            groupBox1.Controls.Add(label7);
            groupBox1.Controls.Add(label4);
            groupBox1.Controls.Add(tbPreview);
            groupBox1.Controls.Add(tbSample);
            groupBox1.Controls.Add(label5);
            resources.ApplyResources(groupBox1, "groupBox1");
            groupBox1.Name = "groupBox1";
            groupBox1.TabStop = false;
            // 
            // label7
            // 
            resources.ApplyResources(label7, "label7");
            label7.ForeColor = System.Drawing.Color.DimGray;
            label7.Name = "label7";
            // 
            // label4
            // 
            resources.ApplyResources(label4, "label4");
            label4.Name = "label4";
            // 
            // gbValueFormat
            // 
            gbValueFormat.Controls.Add(tableLayoutPanel1);
            resources.ApplyResources(gbValueFormat, "gbValueFormat");
            gbValueFormat.Name = "gbValueFormat";
            gbValueFormat.TabStop = false;
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(tableLayoutPanel1, "tableLayoutPanel1");
            tableLayoutPanel1.Controls.Add(flowLayoutPanel1, 1, 2);
            tableLayoutPanel1.Controls.Add(label3, 0, 0);
            tableLayoutPanel1.Controls.Add(lblDecimalPlaces, 0, 1);
            tableLayoutPanel1.Controls.Add(cbFormat, 1, 0);
            tableLayoutPanel1.Controls.Add(label1, 0, 2);
            tableLayoutPanel1.Controls.Add(fpDecimal, 1, 1);
            tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // flowLayoutPanel1
            // 
            flowLayoutPanel1.Controls.Add(tbMissingValue);
            flowLayoutPanel1.Controls.Add(label6);
            resources.ApplyResources(flowLayoutPanel1, "flowLayoutPanel1");
            flowLayoutPanel1.Name = "flowLayoutPanel1";
            // 
            // tbMissingValue
            // 
            resources.ApplyResources(tbMissingValue, "tbMissingValue");
            tbMissingValue.Name = "tbMissingValue";
            // 
            // label6
            // 
            resources.ApplyResources(label6, "label6");
            label6.ForeColor = System.Drawing.Color.DimGray;
            label6.Name = "label6";
            // 
            // label1
            // 
            resources.ApplyResources(label1, "label1");
            label1.Name = "label1";
            // 
            // fpDecimal
            // 
            resources.ApplyResources(fpDecimal, "fpDecimal");
            fpDecimal.Controls.Add(nudDecimalPlaces);
            fpDecimal.Controls.Add(cbThousands);
            fpDecimal.Controls.Add(cbLeadingZeros);
            fpDecimal.Controls.Add(lblLeadingZerosPreview);
            fpDecimal.Name = "fpDecimal";
            // 
            // nudDecimalPlaces
            // 
            resources.ApplyResources(nudDecimalPlaces, "nudDecimalPlaces");
            nudDecimalPlaces.Name = "nudDecimalPlaces";
            // 
            // cbThousands
            // 
            resources.ApplyResources(cbThousands, "cbThousands");
            cbThousands.Name = "cbThousands";
            cbThousands.UseVisualStyleBackColor = true;
            // 
            // cbLeadingZeros
            // 
            resources.ApplyResources(cbLeadingZeros, "cbLeadingZeros");
            cbLeadingZeros.Name = "cbLeadingZeros";
            cbLeadingZeros.UseVisualStyleBackColor = true;
            // 
            // lblLeadingZerosPreview
            // 
            resources.ApplyResources(lblLeadingZerosPreview, "lblLeadingZerosPreview");
            lblLeadingZerosPreview.ForeColor = System.Drawing.Color.DimGray;
            lblLeadingZerosPreview.Name = "lblLeadingZerosPreview";
            // 
            // cbRegionalSettings
            // 
            cbRegionalSettings.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
            cbRegionalSettings.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
            cbRegionalSettings.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            cbRegionalSettings.FormattingEnabled = true;
            resources.ApplyResources(cbRegionalSettings, "cbRegionalSettings");
            cbRegionalSettings.Name = "cbRegionalSettings";
            // 
            // lblFieldName
            // 
            resources.ApplyResources(lblFieldName, "lblFieldName");
            lblFieldName.Name = "lblFieldName";
            // 
            // btnSave
            // 
            resources.ApplyResources(btnSave, "btnSave");
            btnSave.Name = "btnSave";
            btnSave.UseVisualStyleBackColor = true;
            btnSave.Click += btnSave_Click;
            // 
            // groupBox2
            // 
            groupBox2.Controls.Add(cbRegionalSettings);
            groupBox2.Controls.Add(rbUseSpecificRegionalSettings);
            groupBox2.Controls.Add(rbUseLocalRegionalSettings);
            resources.ApplyResources(groupBox2, "groupBox2");
            groupBox2.Name = "groupBox2";
            groupBox2.TabStop = false;
            // 
            // rbUseSpecificRegionalSettings
            // 
            resources.ApplyResources(rbUseSpecificRegionalSettings, "rbUseSpecificRegionalSettings");
            rbUseSpecificRegionalSettings.Name = "rbUseSpecificRegionalSettings";
            rbUseSpecificRegionalSettings.TabStop = true;
            rbUseSpecificRegionalSettings.UseVisualStyleBackColor = true;
            // 
            // rbUseLocalRegionalSettings
            // 
            resources.ApplyResources(rbUseLocalRegionalSettings, "rbUseLocalRegionalSettings");
            rbUseLocalRegionalSettings.Name = "rbUseLocalRegionalSettings";
            rbUseLocalRegionalSettings.TabStop = true;
            rbUseLocalRegionalSettings.UseVisualStyleBackColor = true;
            // 
            // FormattingNumericDialog
            // 
            AcceptButton = btnSave;
            resources.ApplyResources(this, "$this");
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            CancelButton = btnCancel;
            Controls.Add(groupBox2);
            Controls.Add(btnCancel);
            Controls.Add(groupBox1);
            Controls.Add(gbValueFormat);
            Controls.Add(lblFieldName);
            Controls.Add(btnSave);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            MaximizeBox = false;
            Name = "FormattingNumericDialog";
            ShowIcon = false;
            Style.MdiChild.IconHorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Center;
            Style.MdiChild.IconVerticalAlignment = System.Windows.Forms.VisualStyles.VerticalAlignment.Center;
            groupBox1.ResumeLayout(false);
            groupBox1.PerformLayout();
            gbValueFormat.ResumeLayout(false);
            gbValueFormat.PerformLayout();
            tableLayoutPanel1.ResumeLayout(false);
            tableLayoutPanel1.PerformLayout();
            flowLayoutPanel1.ResumeLayout(false);
            flowLayoutPanel1.PerformLayout();
            fpDecimal.ResumeLayout(false);
            fpDecimal.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)nudDecimalPlaces).EndInit();
            groupBox2.ResumeLayout(false);
            groupBox2.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion

        private System.Windows.Forms.TextBox tbSample;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label lblDecimalPlaces;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.TextBox tbPreview;
        private System.Windows.Forms.ComboBox cbFormat;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.GroupBox gbValueFormat;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Label lblFieldName;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.TextBox tbMissingValue;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ComboBox cbRegionalSettings;
        private System.Windows.Forms.FlowLayoutPanel fpDecimal;
        private System.Windows.Forms.NumericUpDown nudDecimalPlaces;
        private System.Windows.Forms.CheckBox cbThousands;
        private System.Windows.Forms.CheckBox cbLeadingZeros;
        private System.Windows.Forms.Label lblLeadingZerosPreview;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.RadioButton rbUseSpecificRegionalSettings;
        private System.Windows.Forms.RadioButton rbUseLocalRegionalSettings;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
        private System.Windows.Forms.Label label6;
    }
}
