namespace PELTENOR.DocComposer.UI
{
    partial class DocumentView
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

        #region User component designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            Areas1 = new System.Windows.Forms.SplitContainer();
            HeaderControls = new Controls.BorderedPanel();
            HeaderElements = new System.Windows.Forms.Panel();
            LabelHeader = new System.Windows.Forms.Label();
            Areas2 = new System.Windows.Forms.SplitContainer();
            BodyControls = new Controls.BorderedPanel();
            BodyElements = new System.Windows.Forms.Panel();
            LabelBody = new System.Windows.Forms.Label();
            FooterControls = new Controls.BorderedPanel();
            FooterElements = new System.Windows.Forms.Panel();
            LabelFooter = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)Areas1).BeginInit();
            Areas1.Panel1.SuspendLayout();
            Areas1.Panel2.SuspendLayout();
            Areas1.SuspendLayout();
            HeaderControls.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)Areas2).BeginInit();
            Areas2.Panel1.SuspendLayout();
            Areas2.Panel2.SuspendLayout();
            Areas2.SuspendLayout();
            BodyControls.SuspendLayout();
            FooterControls.SuspendLayout();
            SuspendLayout();
            // 
            // Areas1
            // 
            Areas1.Dock = System.Windows.Forms.DockStyle.Fill;
            Areas1.Location = new System.Drawing.Point(0, 0);
            Areas1.Name = "Areas1";
            Areas1.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // Areas1.Panel1
            // 
            Areas1.Panel1.Controls.Add(HeaderControls);
            // 
            // Areas1.Panel2
            // 
            Areas1.Panel2.Controls.Add(Areas2);
            Areas1.Size = new System.Drawing.Size(451, 815);
            Areas1.SplitterDistance = 100;
            Areas1.TabIndex = 5;
            Areas1.TabStop = false;
            // 
            // HeaderControls
            // 
            HeaderControls.AutoScroll = true;
            HeaderControls.AutoSize = true;
            HeaderControls.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            HeaderControls.BorderColor = System.Drawing.Color.Gainsboro;
            HeaderControls.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            HeaderControls.BorderThickness = 1;
            HeaderControls.Controls.Add(HeaderElements);
            HeaderControls.Controls.Add(LabelHeader);
            HeaderControls.Cursor = System.Windows.Forms.Cursors.Hand;
            HeaderControls.Dock = System.Windows.Forms.DockStyle.Fill;
            HeaderControls.Location = new System.Drawing.Point(0, 0);
            HeaderControls.Name = "HeaderControls";
            HeaderControls.Padding = new System.Windows.Forms.Padding(2);
            HeaderControls.Size = new System.Drawing.Size(451, 100);
            HeaderControls.TabIndex = 3;
            HeaderControls.Click += HeaderControls_Click;
            // 
            // HeaderElements
            // 
            HeaderElements.AutoScroll = true;
            HeaderElements.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            HeaderElements.Dock = System.Windows.Forms.DockStyle.Fill;
            HeaderElements.Location = new System.Drawing.Point(2, 20);
            HeaderElements.Name = "HeaderElements";
            HeaderElements.Size = new System.Drawing.Size(447, 78);
            HeaderElements.TabIndex = 1;
            HeaderElements.Click += HeaderControls_Click;
            // 
            // LabelHeader
            // 
            LabelHeader.BackColor = System.Drawing.Color.WhiteSmoke;
            LabelHeader.Dock = System.Windows.Forms.DockStyle.Top;
            LabelHeader.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            LabelHeader.ForeColor = System.Drawing.Color.Gray;
            LabelHeader.Location = new System.Drawing.Point(2, 2);
            LabelHeader.Name = "LabelHeader";
            LabelHeader.Padding = new System.Windows.Forms.Padding(0, 2, 0, 0);
            LabelHeader.Size = new System.Drawing.Size(447, 18);
            LabelHeader.TabIndex = 0;
            LabelHeader.Text = "Header";
            LabelHeader.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            LabelHeader.Click += HeaderControls_Click;
            // 
            // Areas2
            // 
            Areas2.Dock = System.Windows.Forms.DockStyle.Fill;
            Areas2.Location = new System.Drawing.Point(0, 0);
            Areas2.Name = "Areas2";
            Areas2.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // Areas2.Panel1
            // 
            Areas2.Panel1.Controls.Add(BodyControls);
            // 
            // Areas2.Panel2
            // 
            Areas2.Panel2.Controls.Add(FooterControls);
            Areas2.Size = new System.Drawing.Size(451, 711);
            Areas2.SplitterDistance = 615;
            Areas2.TabIndex = 0;
            Areas2.TabStop = false;
            // 
            // BodyControls
            // 
            BodyControls.AutoScroll = true;
            BodyControls.AutoSize = true;
            BodyControls.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            BodyControls.BorderColor = System.Drawing.Color.Gainsboro;
            BodyControls.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            BodyControls.BorderThickness = 1;
            BodyControls.Controls.Add(BodyElements);
            BodyControls.Controls.Add(LabelBody);
            BodyControls.Cursor = System.Windows.Forms.Cursors.Hand;
            BodyControls.Dock = System.Windows.Forms.DockStyle.Fill;
            BodyControls.Location = new System.Drawing.Point(0, 0);
            BodyControls.Name = "BodyControls";
            BodyControls.Padding = new System.Windows.Forms.Padding(2);
            BodyControls.Size = new System.Drawing.Size(451, 615);
            BodyControls.TabIndex = 5;
            BodyControls.Click += BodyControls_Click;
            // 
            // BodyElements
            // 
            BodyElements.AutoScroll = true;
            BodyElements.Dock = System.Windows.Forms.DockStyle.Fill;
            BodyElements.Location = new System.Drawing.Point(2, 20);
            BodyElements.Name = "BodyElements";
            BodyElements.Size = new System.Drawing.Size(447, 593);
            BodyElements.TabIndex = 2;
            BodyElements.Click += BodyControls_Click;
            // 
            // LabelBody
            // 
            LabelBody.BackColor = System.Drawing.Color.WhiteSmoke;
            LabelBody.Dock = System.Windows.Forms.DockStyle.Top;
            LabelBody.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            LabelBody.ForeColor = System.Drawing.Color.Gray;
            LabelBody.Location = new System.Drawing.Point(2, 2);
            LabelBody.Name = "LabelBody";
            LabelBody.Padding = new System.Windows.Forms.Padding(0, 2, 0, 0);
            LabelBody.Size = new System.Drawing.Size(447, 18);
            LabelBody.TabIndex = 1;
            LabelBody.Text = "Body";
            LabelBody.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            LabelBody.Click += BodyControls_Click;
            // 
            // FooterControls
            // 
            FooterControls.AutoScroll = true;
            FooterControls.BorderColor = System.Drawing.Color.Gainsboro;
            FooterControls.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            FooterControls.BorderThickness = 1;
            FooterControls.Controls.Add(FooterElements);
            FooterControls.Controls.Add(LabelFooter);
            FooterControls.Cursor = System.Windows.Forms.Cursors.Hand;
            FooterControls.Dock = System.Windows.Forms.DockStyle.Fill;
            FooterControls.Location = new System.Drawing.Point(0, 0);
            FooterControls.Name = "FooterControls";
            FooterControls.Padding = new System.Windows.Forms.Padding(2);
            FooterControls.Size = new System.Drawing.Size(451, 92);
            FooterControls.TabIndex = 4;
            FooterControls.Click += FooterControls_Click;
            // 
            // FooterElements
            // 
            FooterElements.AutoScroll = true;
            FooterElements.Dock = System.Windows.Forms.DockStyle.Fill;
            FooterElements.Location = new System.Drawing.Point(2, 20);
            FooterElements.Name = "FooterElements";
            FooterElements.Size = new System.Drawing.Size(447, 70);
            FooterElements.TabIndex = 3;
            FooterElements.Click += FooterControls_Click;
            // 
            // LabelFooter
            // 
            LabelFooter.BackColor = System.Drawing.Color.WhiteSmoke;
            LabelFooter.Dock = System.Windows.Forms.DockStyle.Top;
            LabelFooter.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            LabelFooter.ForeColor = System.Drawing.Color.Gray;
            LabelFooter.Location = new System.Drawing.Point(2, 2);
            LabelFooter.Name = "LabelFooter";
            LabelFooter.Padding = new System.Windows.Forms.Padding(0, 2, 0, 0);
            LabelFooter.Size = new System.Drawing.Size(447, 18);
            LabelFooter.TabIndex = 1;
            LabelFooter.Text = "Footer";
            LabelFooter.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            LabelFooter.Click += FooterControls_Click;
            // 
            // DocumentView
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            Controls.Add(Areas1);
            Name = "DocumentView";
            Size = new System.Drawing.Size(451, 815);
            Areas1.Panel1.ResumeLayout(false);
            Areas1.Panel1.PerformLayout();
            Areas1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)Areas1).EndInit();
            Areas1.ResumeLayout(false);
            HeaderControls.ResumeLayout(false);
            Areas2.Panel1.ResumeLayout(false);
            Areas2.Panel1.PerformLayout();
            Areas2.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)Areas2).EndInit();
            Areas2.ResumeLayout(false);
            BodyControls.ResumeLayout(false);
            FooterControls.ResumeLayout(false);
            ResumeLayout(false);

        }

        #endregion
        private System.Windows.Forms.SplitContainer Areas1;
        internal Controls.BorderedPanel HeaderControls;
        private System.Windows.Forms.Panel HeaderElements;
        private System.Windows.Forms.Label LabelHeader;
        private System.Windows.Forms.SplitContainer Areas2;
        internal Controls.BorderedPanel BodyControls;
        private System.Windows.Forms.Panel BodyElements;
        private System.Windows.Forms.Label LabelBody;
        internal Controls.BorderedPanel FooterControls;
        private System.Windows.Forms.Panel FooterElements;
        private System.Windows.Forms.Label LabelFooter;
    }
}
