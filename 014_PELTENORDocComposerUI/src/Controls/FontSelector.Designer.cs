namespace PELTENOR.DocComposer.UI.Controls
{
    partial class FontSelector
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

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            fontCombo = new Syncfusion.Windows.Forms.Tools.FontComboBox();
            comboSize = new System.Windows.Forms.ComboBox();
            checkBtnBold = new System.Windows.Forms.CheckBox();
            checkBtnItalic = new System.Windows.Forms.CheckBox();
            checkBtnUnderline = new System.Windows.Forms.CheckBox();
            this.SuspendLayout();
            //
            // fontCombo
            //
            fontCombo.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            fontCombo.FormattingEnabled = true;
            fontCombo.Location = new System.Drawing.Point(0, 2);
            fontCombo.Name = "fontCombo";
            fontCombo.ShowSymbolFontPreview = false;
            fontCombo.Size = new System.Drawing.Size(220, 27);
            fontCombo.TabIndex = 0;
            fontCombo.ThemeStyle.ScrollBarStyle.ArrowButtonBackColor = System.Drawing.Color.FromArgb(255, 255, 255);
            fontCombo.ThemeStyle.ScrollBarStyle.ArrowButtonBorderColor = System.Drawing.Color.FromArgb(225, 225, 225);
            fontCombo.ThemeStyle.ScrollBarStyle.ArrowButtonDisabledBackColor = System.Drawing.Color.FromArgb(225, 225, 225);
            fontCombo.ThemeStyle.ScrollBarStyle.ArrowButtonDisabledBorderColor = System.Drawing.Color.FromArgb(210, 210, 210);
            fontCombo.ThemeStyle.ScrollBarStyle.ArrowButtonHoverBackColor = System.Drawing.Color.FromArgb(114, 114, 114);
            fontCombo.ThemeStyle.ScrollBarStyle.ArrowButtonHoverBorderColor = System.Drawing.Color.FromArgb(94, 94, 94);
            fontCombo.ThemeStyle.ScrollBarStyle.ArrowButtonPressedBackColor = System.Drawing.Color.FromArgb(225, 225, 225);
            fontCombo.ThemeStyle.ScrollBarStyle.ArrowButtonPressedBorderColor = System.Drawing.Color.FromArgb(150, 150, 150);
            fontCombo.ThemeStyle.ScrollBarStyle.ScrollBarBackColor = System.Drawing.Color.FromArgb(225, 225, 225);
            fontCombo.ThemeStyle.ScrollBarStyle.ThumbBorderColor = System.Drawing.Color.FromArgb(171, 171, 171);
            fontCombo.ThemeStyle.ScrollBarStyle.ThumbColor = System.Drawing.Color.FromArgb(255, 255, 255);
            fontCombo.ThemeStyle.ScrollBarStyle.ThumbDisabledBorderColor = System.Drawing.Color.FromArgb(210, 210, 210);
            fontCombo.ThemeStyle.ScrollBarStyle.ThumbDisabledColor = System.Drawing.Color.FromArgb(225, 225, 225);
            fontCombo.ThemeStyle.ScrollBarStyle.ThumbHoverBorderColor = System.Drawing.Color.FromArgb(171, 171, 171);
            fontCombo.ThemeStyle.ScrollBarStyle.ThumbHoverColor = System.Drawing.Color.FromArgb(197, 197, 197);
            fontCombo.ThemeStyle.ScrollBarStyle.ThumbPressedBorderColor = System.Drawing.Color.FromArgb(150, 150, 150);
            fontCombo.ThemeStyle.ScrollBarStyle.ThumbPressedColor = System.Drawing.Color.FromArgb(197, 197, 197);
            fontCombo.SelectedIndexChanged += new System.EventHandler(FontCombo_SelectedIndexChanged);
            //
            // comboSize
            //
            comboSize.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            comboSize.FormattingEnabled = true;
            comboSize.Items.AddRange(new object[] { "8", "9", "10", "11", "12", "14", "16", "18", "20", "22", "24", "28", "32", "36", "48", "72" });
            comboSize.Location = new System.Drawing.Point(223, 2);
            comboSize.Name = "comboSize";
            comboSize.Size = new System.Drawing.Size(47, 28);
            comboSize.TabIndex = 1;
            comboSize.SelectedIndexChanged += new System.EventHandler(ComboSize_SelectedIndexChanged);
            //
            // btnBold
            //
            checkBtnBold.Appearance = System.Windows.Forms.Appearance.Button;
            checkBtnBold.Cursor = System.Windows.Forms.Cursors.Hand;
            checkBtnBold.FlatAppearance.BorderColor = System.Drawing.Color.Gray;
            checkBtnBold.FlatAppearance.CheckedBackColor = System.Drawing.Color.Gainsboro;
            checkBtnBold.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Gainsboro;
            checkBtnBold.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBtnBold.Location = new System.Drawing.Point(272, 1);
            checkBtnBold.Name = "checkBtnBold";
            checkBtnBold.Size = new System.Drawing.Size(31, 30);
            checkBtnBold.TabIndex = 5;
            checkBtnBold.Text = "B";
            checkBtnBold.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            checkBtnBold.UseVisualStyleBackColor = true;
            checkBtnBold.CheckedChanged += new System.EventHandler(CheckBtnBold_CheckedChanged);
            //
            // btnItalic
            //
            checkBtnItalic.Appearance = System.Windows.Forms.Appearance.Button;
            checkBtnItalic.Cursor = System.Windows.Forms.Cursors.Hand;
            checkBtnItalic.FlatAppearance.BorderColor = System.Drawing.Color.Gray;
            checkBtnItalic.FlatAppearance.CheckedBackColor = System.Drawing.Color.Gainsboro;
            checkBtnItalic.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Gainsboro;
            checkBtnItalic.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBtnItalic.Location = new System.Drawing.Point(302, 1);
            checkBtnItalic.Name = "checkBtnItalic";
            checkBtnItalic.Size = new System.Drawing.Size(31, 30);
            checkBtnItalic.TabIndex = 6;
            checkBtnItalic.Text = "I";
            checkBtnItalic.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            checkBtnItalic.UseVisualStyleBackColor = true;
            checkBtnItalic.CheckedChanged += new System.EventHandler(CheckBtnItalic_CheckedChanged);
            //
            // btnUnderline
            //
            checkBtnUnderline.Appearance = System.Windows.Forms.Appearance.Button;
            checkBtnUnderline.Cursor = System.Windows.Forms.Cursors.Hand;
            checkBtnUnderline.FlatAppearance.BorderColor = System.Drawing.Color.Gray;
            checkBtnUnderline.FlatAppearance.CheckedBackColor = System.Drawing.Color.Gainsboro;
            checkBtnUnderline.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Gainsboro;
            checkBtnUnderline.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBtnUnderline.Location = new System.Drawing.Point(332, 1);
            checkBtnUnderline.Name = "checkBtnUnderline";
            checkBtnUnderline.Size = new System.Drawing.Size(31, 30);
            checkBtnUnderline.TabIndex = 7;
            checkBtnUnderline.Text = "U";
            checkBtnUnderline.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            checkBtnUnderline.UseVisualStyleBackColor = true;
            checkBtnUnderline.CheckedChanged += new System.EventHandler(CheckBtnUnderline_CheckedChanged);
            //
            // FontSelector
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 15F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.Controls.Add(checkBtnUnderline);
            this.Controls.Add(checkBtnItalic);
            this.Controls.Add(checkBtnBold);
            this.Controls.Add(comboSize);
            this.Controls.Add(fontCombo);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Name = "FontSelector";
            this.Size = new System.Drawing.Size(373, 36);
            this.ResumeLayout(false);
        }

        #endregion
        private Syncfusion.Windows.Forms.Tools.FontComboBox fontCombo;
        private System.Windows.Forms.ComboBox comboSize;
        private System.Windows.Forms.CheckBox checkBtnBold;
        private System.Windows.Forms.CheckBox checkBtnItalic;
        private System.Windows.Forms.CheckBox checkBtnUnderline;
    }
}
