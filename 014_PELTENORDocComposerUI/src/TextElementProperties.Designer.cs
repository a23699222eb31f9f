namespace PELTENOR.DocComposer.UI
{
    partial class TextElementProperties
    {
        private System.ComponentModel.IContainer components = null;

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TextElementProperties));
            this.FontDialog = new System.Windows.Forms.FontDialog();
            this.panel1 = new System.Windows.Forms.Panel();
            this.CheckAlignRight = new System.Windows.Forms.CheckBox();
            this.CheckAlignCenter = new System.Windows.Forms.CheckBox();
            this.CheckAlignLeft = new System.Windows.Forms.CheckBox();
            this.BtnBackColor = new System.Windows.Forms.Button();
            this.ButtonImages = new System.Windows.Forms.ImageList(this.components);
            this.BtnTextColor = new System.Windows.Forms.Button();
            this.CtrlFontSelector = new PELTENOR.DocComposer.UI.Controls.FontSelector();
            this.BtnFilter = new System.Windows.Forms.Button();
            this.BtnSystem = new System.Windows.Forms.Button();
            this.BtnAddStatistic = new System.Windows.Forms.Button();
            this.BtnPrompt = new System.Windows.Forms.Button();
            this.BtnValue = new System.Windows.Forms.Button();
            this.TextName = new System.Windows.Forms.TextBox();
            this.LabelName = new System.Windows.Forms.Label();
            this.borderedPanel1 = new PELTENOR.DocComposer.UI.Controls.BorderedPanel();
            this.EditTextValue = new System.Windows.Forms.TextBox();
            this.TooTip = new System.Windows.Forms.ToolTip(this.components);
            this.panel1.SuspendLayout();
            this.borderedPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.AutoSize = true;
            this.panel1.Controls.Add(this.CheckAlignRight);
            this.panel1.Controls.Add(this.CheckAlignCenter);
            this.panel1.Controls.Add(this.CheckAlignLeft);
            this.panel1.Controls.Add(this.BtnBackColor);
            this.panel1.Controls.Add(this.BtnTextColor);
            this.panel1.Controls.Add(this.CtrlFontSelector);
            this.panel1.Controls.Add(this.BtnFilter);
            this.panel1.Controls.Add(this.BtnSystem);
            this.panel1.Controls.Add(this.BtnAddStatistic);
            this.panel1.Controls.Add(this.BtnPrompt);
            this.panel1.Controls.Add(this.BtnValue);
            this.panel1.Controls.Add(this.TextName);
            this.panel1.Controls.Add(this.LabelName);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(378, 134);
            this.panel1.TabIndex = 0;
            // 
            // CheckAlignRight
            // 
            this.CheckAlignRight.Appearance = System.Windows.Forms.Appearance.Button;
            this.CheckAlignRight.Cursor = System.Windows.Forms.Cursors.Hand;
            this.CheckAlignRight.Image = global::PELTENOR.DocComposer.UI.Properties.Resources.AlignRight;
            this.CheckAlignRight.Location = new System.Drawing.Point(332, 54);
            this.CheckAlignRight.Name = "CheckAlignRight";
            this.CheckAlignRight.Size = new System.Drawing.Size(34, 41);
            this.CheckAlignRight.TabIndex = 45;
            this.CheckAlignRight.UseVisualStyleBackColor = true;
            this.CheckAlignRight.CheckedChanged += new System.EventHandler(this.CheckAlignRight_CheckedChanged);
            // 
            // CheckAlignCenter
            // 
            this.CheckAlignCenter.Appearance = System.Windows.Forms.Appearance.Button;
            this.CheckAlignCenter.Cursor = System.Windows.Forms.Cursors.Hand;
            this.CheckAlignCenter.Image = global::PELTENOR.DocComposer.UI.Properties.Resources.AlignCenter;
            this.CheckAlignCenter.Location = new System.Drawing.Point(299, 54);
            this.CheckAlignCenter.Name = "CheckAlignCenter";
            this.CheckAlignCenter.Size = new System.Drawing.Size(34, 41);
            this.CheckAlignCenter.TabIndex = 44;
            this.CheckAlignCenter.UseVisualStyleBackColor = true;
            this.CheckAlignCenter.CheckedChanged += new System.EventHandler(this.CheckAlignCenter_CheckedChanged);
            // 
            // CheckAlignLeft
            // 
            this.CheckAlignLeft.Appearance = System.Windows.Forms.Appearance.Button;
            this.CheckAlignLeft.Cursor = System.Windows.Forms.Cursors.Hand;
            this.CheckAlignLeft.Image = global::PELTENOR.DocComposer.UI.Properties.Resources.AlignLeft;
            this.CheckAlignLeft.Location = new System.Drawing.Point(266, 54);
            this.CheckAlignLeft.Name = "CheckAlignLeft";
            this.CheckAlignLeft.Size = new System.Drawing.Size(34, 41);
            this.CheckAlignLeft.TabIndex = 43;
            this.CheckAlignLeft.UseVisualStyleBackColor = true;
            this.CheckAlignLeft.CheckedChanged += new System.EventHandler(this.CheckAlignLeft_CheckedChanged);
            // 
            // BtnBackColor
            // 
            this.BtnBackColor.BackColor = System.Drawing.Color.WhiteSmoke;
            this.BtnBackColor.Cursor = System.Windows.Forms.Cursors.Hand;
            this.BtnBackColor.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.BtnBackColor.ImageIndex = 2;
            this.BtnBackColor.ImageList = this.ButtonImages;
            this.BtnBackColor.Location = new System.Drawing.Point(226, 54);
            this.BtnBackColor.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.BtnBackColor.Name = "BtnBackColor";
            this.BtnBackColor.Size = new System.Drawing.Size(37, 41);
            this.BtnBackColor.TabIndex = 41;
            this.BtnBackColor.UseVisualStyleBackColor = false;
            this.BtnBackColor.Click += new System.EventHandler(this.BtnBackColor_Click);
            // 
            // ButtonImages
            // 
            this.ButtonImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
            this.ButtonImages.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ButtonImages.ImageStream")));
            this.ButtonImages.TransparentColor = System.Drawing.Color.Transparent;
            this.ButtonImages.Images.SetKeyName(0, "SystemValues");
            this.ButtonImages.Images.SetKeyName(1, "ViewFilters");
            this.ButtonImages.Images.SetKeyName(2, "BackColor");
            // 
            // BtnTextColor
            // 
            this.BtnTextColor.BackColor = System.Drawing.Color.WhiteSmoke;
            this.BtnTextColor.Cursor = System.Windows.Forms.Cursors.Hand;
            this.BtnTextColor.Font = new System.Drawing.Font("Segoe UI", 18F, ((System.Drawing.FontStyle)((System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Underline))), System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.BtnTextColor.Location = new System.Drawing.Point(191, 54);
            this.BtnTextColor.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.BtnTextColor.Name = "BtnTextColor";
            this.BtnTextColor.Size = new System.Drawing.Size(36, 41);
            this.BtnTextColor.TabIndex = 42;
            this.BtnTextColor.Text = "A";
            this.BtnTextColor.UseVisualStyleBackColor = false;
            this.BtnTextColor.Click += new System.EventHandler(this.BtnTextColor_Click);
            // 
            // CtrlFontSelector
            // 
            this.CtrlFontSelector.AutoSize = true;
            this.CtrlFontSelector.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.CtrlFontSelector.Location = new System.Drawing.Point(3, 96);
            this.CtrlFontSelector.Name = "CtrlFontSelector";
            this.CtrlFontSelector.SelectedFont = new System.Drawing.Font("Microsoft Sans Serif", 9F);
            this.CtrlFontSelector.Size = new System.Drawing.Size(370, 35);
            this.CtrlFontSelector.TabIndex = 18;
            this.CtrlFontSelector.SelectedFontChanged += new System.EventHandler(this.CtrlFontSelector_SelectedFontChanged);
            // 
            // BtnFilter
            // 
            this.BtnFilter.BackColor = System.Drawing.Color.WhiteSmoke;
            this.BtnFilter.Cursor = System.Windows.Forms.Cursors.Hand;
            this.BtnFilter.ImageKey = "ViewFilters";
            this.BtnFilter.ImageList = this.ButtonImages;
            this.BtnFilter.Location = new System.Drawing.Point(151, 54);
            this.BtnFilter.Name = "BtnFilter";
            this.BtnFilter.Size = new System.Drawing.Size(38, 41);
            this.BtnFilter.TabIndex = 17;
            this.TooTip.SetToolTip(this.BtnFilter, "Selects a value from filters applied to the data. The value will introduced into the document.\r\nIf the filter vallue is a prompt from a user the runtime user response will returned.\r\n");
            this.BtnFilter.UseVisualStyleBackColor = false;
            this.BtnFilter.Click += new System.EventHandler(this.BtnFilter_Click);
            // 
            // BtnSystem
            // 
            this.BtnSystem.BackColor = System.Drawing.Color.WhiteSmoke;
            this.BtnSystem.Cursor = System.Windows.Forms.Cursors.Hand;
            this.BtnSystem.ImageKey = "SystemValues";
            this.BtnSystem.ImageList = this.ButtonImages;
            this.BtnSystem.Location = new System.Drawing.Point(114, 54);
            this.BtnSystem.Name = "BtnSystem";
            this.BtnSystem.Size = new System.Drawing.Size(38, 41);
            this.BtnSystem.TabIndex = 5;
            this.TooTip.SetToolTip(this.BtnSystem, "Selects a system value that will introduced into the document.\r\nThis includes items like filename, view name, current date and time.\r\n");
            this.BtnSystem.UseVisualStyleBackColor = false;
            this.BtnSystem.Click += new System.EventHandler(this.BtnSystem_Click);
            // 
            // BtnAddStatistic
            // 
            this.BtnAddStatistic.BackColor = System.Drawing.Color.WhiteSmoke;
            this.BtnAddStatistic.Cursor = System.Windows.Forms.Cursors.Hand;
            this.BtnAddStatistic.Image = global::PELTENOR.DocComposer.UI.Properties.Resources.VariableStatistic;
            this.BtnAddStatistic.Location = new System.Drawing.Point(3, 54);
            this.BtnAddStatistic.Name = "BtnAddStatistic";
            this.BtnAddStatistic.Size = new System.Drawing.Size(38, 41);
            this.BtnAddStatistic.TabIndex = 2;
            this.TooTip.SetToolTip(this.BtnAddStatistic, "Selects a statistic to insert into the document when it is produced.");
            this.BtnAddStatistic.UseVisualStyleBackColor = false;
            this.BtnAddStatistic.Click += new System.EventHandler(this.BtnAddStatistic_Click);
            // 
            // BtnPrompt
            // 
            this.BtnPrompt.BackColor = System.Drawing.Color.WhiteSmoke;
            this.BtnPrompt.Cursor = System.Windows.Forms.Cursors.Hand;
            this.BtnPrompt.Image = global::PELTENOR.DocComposer.UI.Properties.Resources.Prompt;
            this.BtnPrompt.Location = new System.Drawing.Point(40, 54);
            this.BtnPrompt.Name = "BtnPrompt";
            this.BtnPrompt.Size = new System.Drawing.Size(38, 41);
            this.BtnPrompt.TabIndex = 3;
            this.TooTip.SetToolTip(this.BtnPrompt, "Allows you to enter a prompt that will be requested from the user when the document is produced. \r\nThe answer to the prompt will be inserted in the document.");
            this.BtnPrompt.UseVisualStyleBackColor = false;
            this.BtnPrompt.Click += new System.EventHandler(this.BtnPrompt_Click);
            // 
            // BtnValue
            // 
            this.BtnValue.BackColor = System.Drawing.Color.WhiteSmoke;
            this.BtnValue.Cursor = System.Windows.Forms.Cursors.Hand;
            this.BtnValue.Image = global::PELTENOR.DocComposer.UI.Properties.Resources.VariableValue;
            this.BtnValue.Location = new System.Drawing.Point(77, 54);
            this.BtnValue.Name = "BtnValue";
            this.BtnValue.Size = new System.Drawing.Size(38, 41);
            this.BtnValue.TabIndex = 4;
            this.TooTip.SetToolTip(this.BtnValue, "Select a variable from which the current value shall be inserted into the document.\r\nThe value will be taken from the last record for the specified view in the application.\r\n");
            this.BtnValue.UseVisualStyleBackColor = false;
            this.BtnValue.Click += new System.EventHandler(this.BtnValue_Click);
            // 
            // TextName
            // 
            this.TextName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.TextName.Location = new System.Drawing.Point(3, 25);
            this.TextName.Name = "TextName";
            this.TextName.Size = new System.Drawing.Size(362, 23);
            this.TextName.TabIndex = 0;
            this.TextName.TextChanged += new System.EventHandler(this.TextName_TextChanged);
            // 
            // LabelName
            // 
            this.LabelName.AutoSize = true;
            this.LabelName.Location = new System.Drawing.Point(3, 7);
            this.LabelName.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.LabelName.Name = "LabelName";
            this.LabelName.Size = new System.Drawing.Size(42, 15);
            this.LabelName.TabIndex = 12;
            this.LabelName.Text = "Name:";
            // 
            // borderedPanel1
            // 
            this.borderedPanel1.BorderColor = System.Drawing.Color.Gainsboro;
            this.borderedPanel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.borderedPanel1.BorderThickness = 1;
            this.borderedPanel1.Controls.Add(this.EditTextValue);
            this.borderedPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.borderedPanel1.Location = new System.Drawing.Point(0, 134);
            this.borderedPanel1.Name = "borderedPanel1";
            this.borderedPanel1.Padding = new System.Windows.Forms.Padding(3);
            this.borderedPanel1.Size = new System.Drawing.Size(378, 346);
            this.borderedPanel1.TabIndex = 1;
            // 
            // EditTextValue
            // 
            this.EditTextValue.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.EditTextValue.Dock = System.Windows.Forms.DockStyle.Fill;
            this.EditTextValue.Location = new System.Drawing.Point(3, 3);
            this.EditTextValue.Multiline = true;
            this.EditTextValue.Name = "EditTextValue";
            this.EditTextValue.Size = new System.Drawing.Size(372, 340);
            this.EditTextValue.TabIndex = 0;
            this.EditTextValue.TextChanged += new System.EventHandler(this.EditTextValue_TextChanged);
            this.EditTextValue.KeyDown += new System.Windows.Forms.KeyEventHandler(this.EditTextValue_KeyDown);
            this.EditTextValue.PreviewKeyDown += new System.Windows.Forms.PreviewKeyDownEventHandler(this.EditTextValue_PreviewKeyDown);
            // 
            // TooTip
            // 
            this.TooTip.IsBalloon = true;
            // 
            // TextElementProperties
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 15F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.borderedPanel1);
            this.Controls.Add(this.panel1);
            this.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.Name = "TextElementProperties";
            this.Size = new System.Drawing.Size(378, 480);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.borderedPanel1.ResumeLayout(false);
            this.borderedPanel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.FontDialog FontDialog;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Button BtnAddStatistic;
        private System.Windows.Forms.Button BtnPrompt;
        private System.Windows.Forms.Button BtnValue;
        private System.Windows.Forms.TextBox TextName;
        private System.Windows.Forms.Label LabelName;
        private PELTENOR.DocComposer.UI.Controls.BorderedPanel borderedPanel1;
        private System.Windows.Forms.TextBox EditTextValue;
        private System.Windows.Forms.Button BtnSystem;
        private System.Windows.Forms.ToolTip TooTip;
        private System.Windows.Forms.ImageList ButtonImages;
        private System.Windows.Forms.Button BtnFilter;
        private PELTENOR.DocComposer.UI.Controls.FontSelector CtrlFontSelector;
        private System.Windows.Forms.Button BtnBackColor;
        private System.Windows.Forms.Button BtnTextColor;
        private System.Windows.Forms.CheckBox CheckAlignRight;
        private System.Windows.Forms.CheckBox CheckAlignCenter;
        private System.Windows.Forms.CheckBox CheckAlignLeft;
    }
}
