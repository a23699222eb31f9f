namespace PELTENOR.DocComposer.UI
{
    partial class TableCellProperties
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Panel PanelTextControls;
        private System.Windows.Forms.Button BtnAddStatistic;
        private System.Windows.Forms.Button BtnPrompt;
        private System.Windows.Forms.Button BtnValue;
        private PELTENOR.DocComposer.UI.Controls.BorderedPanel PanelTextValue;
        private System.Windows.Forms.TextBox EditTextValue;
        private System.Windows.Forms.FontDialog FontDialog;
        private System.Windows.Forms.Button BtnSystem;
        private System.Windows.Forms.ToolTip ToolTip;
        private System.Windows.Forms.ImageList ButtonImages;
        private System.Windows.Forms.Button BtnViewFilter;
        private PELTENOR.DocComposer.UI.Controls.FontSelector CtrlFontSelector;
        private System.Windows.Forms.Button BtnBackColor;
        private System.Windows.Forms.Button BtnTextColor;
        private System.Windows.Forms.Panel PanelImageControls;
        private System.Windows.Forms.NumericUpDown NumericPercentWidth;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Button BtnImage;
        private System.Windows.Forms.TextBox TextImagePath;
        private System.Windows.Forms.Label label1;
        private PELTENOR.DocComposer.UI.Controls.BorderedPanel PanelPreview;
        private System.Windows.Forms.PictureBox ImagePreview;
        private System.Windows.Forms.Panel PanelColumnTypeSelector;
        private PELTENOR.DocComposer.UI.Controls.SegmentedControl TableCellTextImageSelector;
        private System.Windows.Forms.CheckBox CheckImageAlignLeft;
        private System.Windows.Forms.CheckBox CheckImageAlignRight;
        private System.Windows.Forms.CheckBox CheckImageAlignCenter;
        private System.Windows.Forms.CheckBox CheckAlignRight;
        private System.Windows.Forms.CheckBox CheckAlignCenter;
        private System.Windows.Forms.CheckBox CheckAlignLeft;

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TableCellProperties));
            PELTENOR.DocComposer.UI.Controls.SegmentItem segmentItem1 = new PELTENOR.DocComposer.UI.Controls.SegmentItem();
            PELTENOR.DocComposer.UI.Controls.SegmentItem segmentItem2 = new PELTENOR.DocComposer.UI.Controls.SegmentItem();
            this.PanelTextControls = new System.Windows.Forms.Panel();
            this.CheckAlignRight = new System.Windows.Forms.CheckBox();
            this.BtnBackColor = new System.Windows.Forms.Button();
            this.ButtonImages = new System.Windows.Forms.ImageList(this.components);
            this.CheckAlignCenter = new System.Windows.Forms.CheckBox();
            this.CheckAlignLeft = new System.Windows.Forms.CheckBox();
            this.BtnTextColor = new System.Windows.Forms.Button();
            this.CtrlFontSelector = new PELTENOR.DocComposer.UI.Controls.FontSelector();
            this.BtnViewFilter = new System.Windows.Forms.Button();
            this.BtnSystem = new System.Windows.Forms.Button();
            this.BtnAddStatistic = new System.Windows.Forms.Button();
            this.BtnPrompt = new System.Windows.Forms.Button();
            this.BtnValue = new System.Windows.Forms.Button();
            this.PanelTextValue = new PELTENOR.DocComposer.UI.Controls.BorderedPanel();
            this.EditTextValue = new System.Windows.Forms.TextBox();
            this.FontDialog = new System.Windows.Forms.FontDialog();
            this.ToolTip = new System.Windows.Forms.ToolTip(this.components);
            this.PanelImageControls = new System.Windows.Forms.Panel();
            this.CheckImageAlignRight = new System.Windows.Forms.CheckBox();
            this.CheckImageAlignCenter = new System.Windows.Forms.CheckBox();
            this.CheckImageAlignLeft = new System.Windows.Forms.CheckBox();
            this.BtnImage = new System.Windows.Forms.Button();
            this.TextImagePath = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.NumericPercentWidth = new System.Windows.Forms.NumericUpDown();
            this.label2 = new System.Windows.Forms.Label();
            this.PanelPreview = new PELTENOR.DocComposer.UI.Controls.BorderedPanel();
            this.ImagePreview = new System.Windows.Forms.PictureBox();
            this.PanelColumnTypeSelector = new System.Windows.Forms.Panel();
            this.TableCellTextImageSelector = new PELTENOR.DocComposer.UI.Controls.SegmentedControl();
            this.PanelTextControls.SuspendLayout();
            this.PanelTextValue.SuspendLayout();
            this.PanelImageControls.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.NumericPercentWidth)).BeginInit();
            this.PanelPreview.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ImagePreview)).BeginInit();
            this.PanelColumnTypeSelector.SuspendLayout();
            this.SuspendLayout();
            // 
            // PanelTextControls
            // 
            this.PanelTextControls.AutoSize = true;
            this.PanelTextControls.Controls.Add(this.CheckAlignRight);
            this.PanelTextControls.Controls.Add(this.BtnBackColor);
            this.PanelTextControls.Controls.Add(this.CheckAlignCenter);
            this.PanelTextControls.Controls.Add(this.CheckAlignLeft);
            this.PanelTextControls.Controls.Add(this.BtnTextColor);
            this.PanelTextControls.Controls.Add(this.CtrlFontSelector);
            this.PanelTextControls.Controls.Add(this.BtnViewFilter);
            this.PanelTextControls.Controls.Add(this.BtnSystem);
            this.PanelTextControls.Controls.Add(this.BtnAddStatistic);
            this.PanelTextControls.Controls.Add(this.BtnPrompt);
            this.PanelTextControls.Controls.Add(this.BtnValue);
            this.PanelTextControls.Dock = System.Windows.Forms.DockStyle.Top;
            this.PanelTextControls.Location = new System.Drawing.Point(1, 187);
            this.PanelTextControls.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.PanelTextControls.Name = "PanelTextControls";
            this.PanelTextControls.Size = new System.Drawing.Size(374, 86);
            this.PanelTextControls.TabIndex = 1;
            // 
            // CheckAlignRight
            // 
            this.CheckAlignRight.Appearance = System.Windows.Forms.Appearance.Button;
            this.CheckAlignRight.Cursor = System.Windows.Forms.Cursors.Hand;
            this.CheckAlignRight.Image = global::PELTENOR.DocComposer.UI.Properties.Resources.AlignRight;
            this.CheckAlignRight.Location = new System.Drawing.Point(327, 4);
            this.CheckAlignRight.Name = "CheckAlignRight";
            this.CheckAlignRight.Size = new System.Drawing.Size(37, 41);
            this.CheckAlignRight.TabIndex = 32;
            this.CheckAlignRight.UseVisualStyleBackColor = true;
            this.CheckAlignRight.CheckedChanged += new System.EventHandler(this.CheckAlignRight_CheckedChanged);
            // 
            // BtnBackColor
            // 
            this.BtnBackColor.BackColor = System.Drawing.Color.WhiteSmoke;
            this.BtnBackColor.Cursor = System.Windows.Forms.Cursors.Hand;
            this.BtnBackColor.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.BtnBackColor.ImageIndex = 2;
            this.BtnBackColor.ImageList = this.ButtonImages;
            this.BtnBackColor.Location = new System.Drawing.Point(221, 4);
            this.BtnBackColor.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.BtnBackColor.Name = "BtnBackColor";
            this.BtnBackColor.Size = new System.Drawing.Size(33, 41);
            this.BtnBackColor.TabIndex = 39;
            this.ToolTip.SetToolTip(this.BtnBackColor, "Background color of the cell");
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
            // CheckAlignCenter
            // 
            this.CheckAlignCenter.Appearance = System.Windows.Forms.Appearance.Button;
            this.CheckAlignCenter.Cursor = System.Windows.Forms.Cursors.Hand;
            this.CheckAlignCenter.Image = global::PELTENOR.DocComposer.UI.Properties.Resources.AlignCenter;
            this.CheckAlignCenter.Location = new System.Drawing.Point(291, 4);
            this.CheckAlignCenter.Name = "CheckAlignCenter";
            this.CheckAlignCenter.Size = new System.Drawing.Size(37, 41);
            this.CheckAlignCenter.TabIndex = 31;
            this.CheckAlignCenter.UseVisualStyleBackColor = true;
            this.CheckAlignCenter.CheckedChanged += new System.EventHandler(this.CheckAlignCenter_CheckedChanged);
            // 
            // CheckAlignLeft
            // 
            this.CheckAlignLeft.Appearance = System.Windows.Forms.Appearance.Button;
            this.CheckAlignLeft.Cursor = System.Windows.Forms.Cursors.Hand;
            this.CheckAlignLeft.Image = global::PELTENOR.DocComposer.UI.Properties.Resources.AlignLeft;
            this.CheckAlignLeft.Location = new System.Drawing.Point(255, 4);
            this.CheckAlignLeft.Name = "CheckAlignLeft";
            this.CheckAlignLeft.Size = new System.Drawing.Size(37, 41);
            this.CheckAlignLeft.TabIndex = 30;
            this.CheckAlignLeft.UseVisualStyleBackColor = true;
            this.CheckAlignLeft.CheckedChanged += new System.EventHandler(this.CheckAlignLeft_CheckedChanged);
            // 
            // BtnTextColor
            // 
            this.BtnTextColor.BackColor = System.Drawing.Color.WhiteSmoke;
            this.BtnTextColor.Cursor = System.Windows.Forms.Cursors.Hand;
            this.BtnTextColor.Font = new System.Drawing.Font("Segoe UI", 18F, ((System.Drawing.FontStyle)((System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Underline))), System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.BtnTextColor.Location = new System.Drawing.Point(189, 4);
            this.BtnTextColor.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.BtnTextColor.Name = "BtnTextColor";
            this.BtnTextColor.Size = new System.Drawing.Size(33, 41);
            this.BtnTextColor.TabIndex = 40;
            this.BtnTextColor.Text = "A";
            this.ToolTip.SetToolTip(this.BtnTextColor, "Color of text within the cell");
            this.BtnTextColor.UseVisualStyleBackColor = false;
            this.BtnTextColor.Click += new System.EventHandler(this.BtnTextColor_Click);
            // 
            // CtrlFontSelector
            // 
            this.CtrlFontSelector.AutoSize = true;
            this.CtrlFontSelector.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.CtrlFontSelector.Location = new System.Drawing.Point(1, 48);
            this.CtrlFontSelector.Name = "CtrlFontSelector";
            this.CtrlFontSelector.SelectedFont = new System.Drawing.Font("Microsoft Sans Serif", 9F);
            this.CtrlFontSelector.Size = new System.Drawing.Size(366, 35);
            this.CtrlFontSelector.TabIndex = 38;
            this.CtrlFontSelector.SelectedFontChanged += new System.EventHandler(this.CtrlFontSelector_SelectedFontChanged);
            // 
            // BtnViewFilter
            // 
            this.BtnViewFilter.BackColor = System.Drawing.Color.WhiteSmoke;
            this.BtnViewFilter.Cursor = System.Windows.Forms.Cursors.Hand;
            this.BtnViewFilter.ImageKey = "ViewFilters";
            this.BtnViewFilter.ImageList = this.ButtonImages;
            this.BtnViewFilter.Location = new System.Drawing.Point(151, 4);
            this.BtnViewFilter.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.BtnViewFilter.Name = "BtnViewFilter";
            this.BtnViewFilter.Size = new System.Drawing.Size(37, 41);
            this.BtnViewFilter.TabIndex = 37;
            this.ToolTip.SetToolTip(this.BtnViewFilter, "Selects a value from filters applied to the data. The value will introduced into the document.\r\nIf the filter vallue is a prompt from a user the runtime user response will returned.\r\n");
            this.BtnViewFilter.UseVisualStyleBackColor = false;
            this.BtnViewFilter.Click += new System.EventHandler(this.BtnViewFilter_Click);
            // 
            // BtnSystem
            // 
            this.BtnSystem.BackColor = System.Drawing.Color.WhiteSmoke;
            this.BtnSystem.Cursor = System.Windows.Forms.Cursors.Hand;
            this.BtnSystem.ImageKey = "SystemValues";
            this.BtnSystem.ImageList = this.ButtonImages;
            this.BtnSystem.Location = new System.Drawing.Point(115, 4);
            this.BtnSystem.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.BtnSystem.Name = "BtnSystem";
            this.BtnSystem.Size = new System.Drawing.Size(37, 41);
            this.BtnSystem.TabIndex = 4;
            this.ToolTip.SetToolTip(this.BtnSystem, "Selects a system value that will introduced into the document.\r\nThis includes items like filename, view name, current date and time.\r\n");
            this.BtnSystem.UseVisualStyleBackColor = false;
            this.BtnSystem.Click += new System.EventHandler(this.BtnSystem_Click);
            // 
            // BtnAddStatistic
            // 
            this.BtnAddStatistic.BackColor = System.Drawing.Color.WhiteSmoke;
            this.BtnAddStatistic.Cursor = System.Windows.Forms.Cursors.Hand;
            this.BtnAddStatistic.Image = global::PELTENOR.DocComposer.UI.Properties.Resources.VariableStatistic;
            this.BtnAddStatistic.Location = new System.Drawing.Point(1, 4);
            this.BtnAddStatistic.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.BtnAddStatistic.Name = "BtnAddStatistic";
            this.BtnAddStatistic.Size = new System.Drawing.Size(39, 41);
            this.BtnAddStatistic.TabIndex = 1;
            this.ToolTip.SetToolTip(this.BtnAddStatistic, "Selects a statistic to insert into the document when it is produced.");
            this.BtnAddStatistic.UseVisualStyleBackColor = false;
            this.BtnAddStatistic.Click += new System.EventHandler(this.BtnAddStatistic_Click);
            // 
            // BtnPrompt
            // 
            this.BtnPrompt.BackColor = System.Drawing.Color.WhiteSmoke;
            this.BtnPrompt.Cursor = System.Windows.Forms.Cursors.Hand;
            this.BtnPrompt.Image = global::PELTENOR.DocComposer.UI.Properties.Resources.Prompt;
            this.BtnPrompt.Location = new System.Drawing.Point(39, 4);
            this.BtnPrompt.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.BtnPrompt.Name = "BtnPrompt";
            this.BtnPrompt.Size = new System.Drawing.Size(39, 41);
            this.BtnPrompt.TabIndex = 2;
            this.ToolTip.SetToolTip(this.BtnPrompt, "Allows you to enter a prompt that will be requested from the user when the document is produced. \r\nThe answer to the prompt will be inserted in the document.\r\n");
            this.BtnPrompt.UseVisualStyleBackColor = false;
            this.BtnPrompt.Click += new System.EventHandler(this.BtnPrompt_Click);
            // 
            // BtnValue
            // 
            this.BtnValue.BackColor = System.Drawing.Color.WhiteSmoke;
            this.BtnValue.Cursor = System.Windows.Forms.Cursors.Hand;
            this.BtnValue.Image = global::PELTENOR.DocComposer.UI.Properties.Resources.VariableValue;
            this.BtnValue.Location = new System.Drawing.Point(77, 4);
            this.BtnValue.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.BtnValue.Name = "BtnValue";
            this.BtnValue.Size = new System.Drawing.Size(39, 41);
            this.BtnValue.TabIndex = 3;
            this.ToolTip.SetToolTip(this.BtnValue, "Select a variable from which the current value shall be inserted into the document.\r\nThe value will be taken from the last record for the specified view in the application.\r\n");
            this.BtnValue.UseVisualStyleBackColor = false;
            this.BtnValue.Click += new System.EventHandler(this.BtnValue_Click);
            // 
            // PanelTextValue
            // 
            this.PanelTextValue.BorderColor = System.Drawing.Color.Gainsboro;
            this.PanelTextValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.PanelTextValue.BorderThickness = 1;
            this.PanelTextValue.Controls.Add(this.EditTextValue);
            this.PanelTextValue.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PanelTextValue.Location = new System.Drawing.Point(1, 432);
            this.PanelTextValue.Name = "PanelTextValue";
            this.PanelTextValue.Padding = new System.Windows.Forms.Padding(3);
            this.PanelTextValue.Size = new System.Drawing.Size(374, 144);
            this.PanelTextValue.TabIndex = 2;
            // 
            // EditTextValue
            // 
            this.EditTextValue.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.EditTextValue.Dock = System.Windows.Forms.DockStyle.Fill;
            this.EditTextValue.Location = new System.Drawing.Point(3, 3);
            this.EditTextValue.Multiline = true;
            this.EditTextValue.Name = "EditTextValue";
            this.EditTextValue.Size = new System.Drawing.Size(368, 138);
            this.EditTextValue.TabIndex = 0;
            this.EditTextValue.TextChanged += new System.EventHandler(this.EditTextValue_TextChanged);
            this.EditTextValue.KeyDown += new System.Windows.Forms.KeyEventHandler(this.EditTextValue_KeyDown);
            this.EditTextValue.PreviewKeyDown += new System.Windows.Forms.PreviewKeyDownEventHandler(this.EditTextValue_PreviewKeyDown);
            // 
            // ToolTip
            // 
            this.ToolTip.IsBalloon = true;
            // 
            // PanelImageControls
            // 
            this.PanelImageControls.Controls.Add(this.CheckImageAlignRight);
            this.PanelImageControls.Controls.Add(this.CheckImageAlignCenter);
            this.PanelImageControls.Controls.Add(this.CheckImageAlignLeft);
            this.PanelImageControls.Controls.Add(this.BtnImage);
            this.PanelImageControls.Controls.Add(this.TextImagePath);
            this.PanelImageControls.Controls.Add(this.label1);
            this.PanelImageControls.Controls.Add(this.NumericPercentWidth);
            this.PanelImageControls.Controls.Add(this.label2);
            this.PanelImageControls.Dock = System.Windows.Forms.DockStyle.Top;
            this.PanelImageControls.Location = new System.Drawing.Point(1, 37);
            this.PanelImageControls.Name = "PanelImageControls";
            this.PanelImageControls.Size = new System.Drawing.Size(374, 150);
            this.PanelImageControls.TabIndex = 3;
            this.PanelImageControls.Visible = false;
            // 
            // CheckImageAlignRight
            // 
            this.CheckImageAlignRight.Appearance = System.Windows.Forms.Appearance.Button;
            this.CheckImageAlignRight.Cursor = System.Windows.Forms.Cursors.Hand;
            this.CheckImageAlignRight.Image = global::PELTENOR.DocComposer.UI.Properties.Resources.AlignRight;
            this.CheckImageAlignRight.Location = new System.Drawing.Point(78, 105);
            this.CheckImageAlignRight.Name = "CheckImageAlignRight";
            this.CheckImageAlignRight.Size = new System.Drawing.Size(39, 38);
            this.CheckImageAlignRight.TabIndex = 29;
            this.CheckImageAlignRight.UseVisualStyleBackColor = true;
            this.CheckImageAlignRight.CheckedChanged += new System.EventHandler(this.CheckImageAlignRight_CheckedChanged);
            // 
            // CheckImageAlignCenter
            // 
            this.CheckImageAlignCenter.Appearance = System.Windows.Forms.Appearance.Button;
            this.CheckImageAlignCenter.Cursor = System.Windows.Forms.Cursors.Hand;
            this.CheckImageAlignCenter.Image = global::PELTENOR.DocComposer.UI.Properties.Resources.AlignCenter;
            this.CheckImageAlignCenter.Location = new System.Drawing.Point(40, 105);
            this.CheckImageAlignCenter.Name = "CheckImageAlignCenter";
            this.CheckImageAlignCenter.Size = new System.Drawing.Size(39, 38);
            this.CheckImageAlignCenter.TabIndex = 28;
            this.CheckImageAlignCenter.UseVisualStyleBackColor = true;
            this.CheckImageAlignCenter.CheckedChanged += new System.EventHandler(this.CheckImageAlignCenter_CheckedChanged);
            // 
            // CheckImageAlignLeft
            // 
            this.CheckImageAlignLeft.Appearance = System.Windows.Forms.Appearance.Button;
            this.CheckImageAlignLeft.Cursor = System.Windows.Forms.Cursors.Hand;
            this.CheckImageAlignLeft.Image = global::PELTENOR.DocComposer.UI.Properties.Resources.AlignLeft;
            this.CheckImageAlignLeft.Location = new System.Drawing.Point(2, 105);
            this.CheckImageAlignLeft.Name = "CheckImageAlignLeft";
            this.CheckImageAlignLeft.Size = new System.Drawing.Size(39, 38);
            this.CheckImageAlignLeft.TabIndex = 27;
            this.CheckImageAlignLeft.UseVisualStyleBackColor = true;
            this.CheckImageAlignLeft.CheckedChanged += new System.EventHandler(this.CheckImageAlignLeft_CheckedChanged);
            // 
            // BtnImage
            // 
            this.BtnImage.BackColor = System.Drawing.Color.WhiteSmoke;
            this.BtnImage.Location = new System.Drawing.Point(272, 26);
            this.BtnImage.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.BtnImage.Name = "BtnImage";
            this.BtnImage.Size = new System.Drawing.Size(28, 27);
            this.BtnImage.TabIndex = 25;
            this.BtnImage.Text = "...";
            this.BtnImage.UseVisualStyleBackColor = false;
            this.BtnImage.Click += new System.EventHandler(this.BtnImage_Click);
            // 
            // TextImagePath
            // 
            this.TextImagePath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.TextImagePath.Location = new System.Drawing.Point(5, 27);
            this.TextImagePath.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.TextImagePath.Name = "TextImagePath";
            this.TextImagePath.Size = new System.Drawing.Size(262, 23);
            this.TextImagePath.TabIndex = 24;
            this.TextImagePath.Validating += new System.ComponentModel.CancelEventHandler(this.TextImagePath_Validating);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(3, 9);
            this.label1.Margin = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(43, 15);
            this.label1.TabIndex = 26;
            this.label1.Text = "Image:";
            // 
            // NumericPercentWidth
            // 
            this.NumericPercentWidth.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.NumericPercentWidth.Location = new System.Drawing.Point(5, 75);
            this.NumericPercentWidth.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.NumericPercentWidth.Minimum = new decimal(new int[] { 5, 0, 0, 0 });
            this.NumericPercentWidth.Name = "NumericPercentWidth";
            this.NumericPercentWidth.Size = new System.Drawing.Size(79, 23);
            this.NumericPercentWidth.TabIndex = 22;
            this.NumericPercentWidth.Value = new decimal(new int[] { 5, 0, 0, 0 });
            this.NumericPercentWidth.ValueChanged += new System.EventHandler(this.NumericPercentWidth_ValueChanged);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(3, 57);
            this.label2.Margin = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(85, 15);
            this.label2.TabIndex = 23;
            this.label2.Text = "Percent Width:";
            // 
            // PanelPreview
            // 
            this.PanelPreview.BorderColor = System.Drawing.Color.Gainsboro;
            this.PanelPreview.BorderThickness = 1;
            this.PanelPreview.Controls.Add(this.ImagePreview);
            this.PanelPreview.Dock = System.Windows.Forms.DockStyle.Top;
            this.PanelPreview.Location = new System.Drawing.Point(1, 273);
            this.PanelPreview.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.PanelPreview.Name = "PanelPreview";
            this.PanelPreview.Padding = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.PanelPreview.Size = new System.Drawing.Size(374, 159);
            this.PanelPreview.TabIndex = 4;
            this.PanelPreview.Visible = false;
            // 
            // ImagePreview
            // 
            this.ImagePreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.ImagePreview.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ImagePreview.Location = new System.Drawing.Point(4, 3);
            this.ImagePreview.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.ImagePreview.Name = "ImagePreview";
            this.ImagePreview.Size = new System.Drawing.Size(366, 153);
            this.ImagePreview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.ImagePreview.TabIndex = 3;
            this.ImagePreview.TabStop = false;
            // 
            // PanelColumnTypeSelector
            // 
            this.PanelColumnTypeSelector.Controls.Add(this.TableCellTextImageSelector);
            this.PanelColumnTypeSelector.Dock = System.Windows.Forms.DockStyle.Top;
            this.PanelColumnTypeSelector.Location = new System.Drawing.Point(1, 1);
            this.PanelColumnTypeSelector.Name = "PanelColumnTypeSelector";
            this.PanelColumnTypeSelector.Size = new System.Drawing.Size(374, 36);
            this.PanelColumnTypeSelector.TabIndex = 4;
            // 
            // TableCellTextImageSelector
            // 
            this.TableCellTextImageSelector.CornerRadius = 5;
            this.TableCellTextImageSelector.Cursor = System.Windows.Forms.Cursors.Hand;
            this.TableCellTextImageSelector.Font = new System.Drawing.Font("Segoe UI", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.TableCellTextImageSelector.HoverBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(235)))), ((int)(((byte)(242)))), ((int)(((byte)(255)))));
            segmentItem1.Tag = null;
            segmentItem1.Text = "Text";
            segmentItem2.Tag = null;
            segmentItem2.Text = "Image";
            this.TableCellTextImageSelector.Items.Add(segmentItem1);
            this.TableCellTextImageSelector.Items.Add(segmentItem2);
            this.TableCellTextImageSelector.Location = new System.Drawing.Point(2, 6);
            this.TableCellTextImageSelector.Name = "TableCellTextImageSelector";
            this.TableCellTextImageSelector.SelectedIndex = 0;
            this.TableCellTextImageSelector.Size = new System.Drawing.Size(148, 25);
            this.TableCellTextImageSelector.TabIndex = 2;
            this.TableCellTextImageSelector.Text = "segmentedControl1";
            this.TableCellTextImageSelector.SelectedIndexChanged += new System.EventHandler(this.TableCellTextImageSelector_SelectedIndexChanged);
            // 
            // TableCellProperties
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 15F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.PanelTextValue);
            this.Controls.Add(this.PanelPreview);
            this.Controls.Add(this.PanelTextControls);
            this.Controls.Add(this.PanelImageControls);
            this.Controls.Add(this.PanelColumnTypeSelector);
            this.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.Name = "TableCellProperties";
            this.Padding = new System.Windows.Forms.Padding(1);
            this.Size = new System.Drawing.Size(376, 577);
            this.PanelTextControls.ResumeLayout(false);
            this.PanelTextControls.PerformLayout();
            this.PanelTextValue.ResumeLayout(false);
            this.PanelTextValue.PerformLayout();
            this.PanelImageControls.ResumeLayout(false);
            this.PanelImageControls.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.NumericPercentWidth)).EndInit();
            this.PanelPreview.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ImagePreview)).EndInit();
            this.PanelColumnTypeSelector.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
