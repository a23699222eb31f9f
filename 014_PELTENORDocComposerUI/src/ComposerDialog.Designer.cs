using PELTENOR.DocComposer.UI.Controls;
using System.Windows.Forms;
namespace PELTENOR.DocComposer.UI
{
    partial class ComposerDialog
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
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(ComposerDialog));
            PanelNavigation = new System.Windows.Forms.Panel();
            NavigationView = new NavigationView();
            DocumentActionsControl = new ActionsComposerAreaControl();
            PanelProperties = new System.Windows.Forms.Panel();
            PropertiesView = new PropertiesView();
            PanelPreview = new System.Windows.Forms.Panel();
            DocumentView = new DocumentView();
            openFileDialog = new System.Windows.Forms.OpenFileDialog();
            BtnClose = new System.Windows.Forms.Button();
            PanelDocumentActions = new Controls.BorderedPanel();
            BtnExportToWord = new System.Windows.Forms.Button();
            BtnPreview = new System.Windows.Forms.Button();
            BtnProperties = new System.Windows.Forms.Button();
            BtnSave = new System.Windows.Forms.Button();
            LabelApplicationFilePath = new System.Windows.Forms.Label();
            LabelApplicationInfo = new System.Windows.Forms.Label();
            PanelNavigation.SuspendLayout();
            PanelProperties.SuspendLayout();
            PanelPreview.SuspendLayout();
            PanelDocumentActions.SuspendLayout();
            SuspendLayout();
            // 
            // PanelNavigation
            // 
            PanelNavigation.Controls.Add(NavigationView);
            PanelNavigation.Controls.Add(DocumentActionsControl);
            PanelNavigation.Dock = System.Windows.Forms.DockStyle.Left;
            PanelNavigation.Location = new System.Drawing.Point(2, 94);
            PanelNavigation.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            PanelNavigation.Name = "PanelNavigation";
            PanelNavigation.Padding = new System.Windows.Forms.Padding(0, 0, 2, 0);
            PanelNavigation.Size = new System.Drawing.Size(231, 611);
            PanelNavigation.TabIndex = 1;
            // 
            // NavigationView
            // 
            NavigationView.BorderColor = System.Drawing.Color.Gainsboro;
            NavigationView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            NavigationView.Caption = "Report Document Elements";
            NavigationView.Dock = System.Windows.Forms.DockStyle.Fill;
            NavigationView.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
            NavigationView.Location = new System.Drawing.Point(0, 249);
            NavigationView.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            NavigationView.Name = "NavigationView";
            NavigationView.Padding = new System.Windows.Forms.Padding(0, 2, 0, 0);
            NavigationView.ShowTitle = true;
            NavigationView.Size = new System.Drawing.Size(229, 362);
            NavigationView.TabIndex = 1;
            // 
            // DocumentActionsControl
            // 
            DocumentActionsControl.BorderColor = System.Drawing.Color.Gainsboro;
            DocumentActionsControl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            DocumentActionsControl.Caption = "Library";
            DocumentActionsControl.Dock = System.Windows.Forms.DockStyle.Top;
            DocumentActionsControl.Location = new System.Drawing.Point(0, 0);
            DocumentActionsControl.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            DocumentActionsControl.Name = "DocumentActionsControl";
            DocumentActionsControl.Padding = new System.Windows.Forms.Padding(0, 2, 0, 0);
            DocumentActionsControl.ShowTitle = true;
            DocumentActionsControl.Size = new System.Drawing.Size(229, 249);
            DocumentActionsControl.TabIndex = 0;
            // 
            // PanelProperties
            // 
            PanelProperties.Controls.Add(PropertiesView);
            PanelProperties.Dock = System.Windows.Forms.DockStyle.Right;
            PanelProperties.Location = new System.Drawing.Point(1099, 94);
            PanelProperties.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            PanelProperties.Name = "PanelProperties";
            PanelProperties.Size = new System.Drawing.Size(387, 611);
            PanelProperties.TabIndex = 2;
            // 
            // PropertiesView
            // 
            PropertiesView.BorderColor = System.Drawing.Color.Gainsboro;
            PropertiesView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            PropertiesView.Caption = "Properties";
            PropertiesView.CurrentElement = null;
            PropertiesView.Dock = System.Windows.Forms.DockStyle.Fill;
            PropertiesView.Location = new System.Drawing.Point(0, 0);
            PropertiesView.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            PropertiesView.Name = "PropertiesView";
            PropertiesView.Padding = new System.Windows.Forms.Padding(2, 2, 0, 0);
            PropertiesView.ShowTitle = true;
            PropertiesView.Size = new System.Drawing.Size(387, 611);
            PropertiesView.TabIndex = 0;
            // 
            // PanelPreview
            // 
            PanelPreview.Controls.Add(DocumentView);
            PanelPreview.Dock = System.Windows.Forms.DockStyle.Fill;
            PanelPreview.Location = new System.Drawing.Point(233, 94);
            PanelPreview.Name = "PanelPreview";
            PanelPreview.Size = new System.Drawing.Size(866, 611);
            PanelPreview.TabIndex = 3;
            // 
            // DocumentView
            // 
            DocumentView.Dock = System.Windows.Forms.DockStyle.Fill;
            DocumentView.Location = new System.Drawing.Point(0, 0);
            DocumentView.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            DocumentView.Name = "DocumentView";
            DocumentView.Padding = new System.Windows.Forms.Padding(0, 2, 0, 0);
            DocumentView.Size = new System.Drawing.Size(866, 611);
            DocumentView.TabIndex = 0;
            // 
            // BtnClose
            // 
            BtnClose.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            BtnClose.Cursor = System.Windows.Forms.Cursors.Hand;
            BtnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            BtnClose.Location = new System.Drawing.Point(1352, 31);
            BtnClose.Name = "BtnClose";
            BtnClose.Size = new System.Drawing.Size(123, 34);
            BtnClose.TabIndex = 4;
            BtnClose.Text = "Close";
            BtnClose.UseVisualStyleBackColor = true;
            BtnClose.Click += BtnClose_Click;
            // 
            // PanelDocumentActions
            // 
            PanelDocumentActions.BackColor = System.Drawing.SystemColors.Control;
            PanelDocumentActions.BorderColor = System.Drawing.Color.Gainsboro;
            PanelDocumentActions.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            PanelDocumentActions.BorderThickness = 1;
            PanelDocumentActions.Controls.Add(BtnExportToWord);
            PanelDocumentActions.Controls.Add(BtnClose);
            PanelDocumentActions.Controls.Add(BtnPreview);
            PanelDocumentActions.Controls.Add(BtnProperties);
            PanelDocumentActions.Controls.Add(BtnSave);
            PanelDocumentActions.Controls.Add(LabelApplicationFilePath);
            PanelDocumentActions.Controls.Add(LabelApplicationInfo);
            PanelDocumentActions.Dock = System.Windows.Forms.DockStyle.Top;
            PanelDocumentActions.Location = new System.Drawing.Point(2, 2);
            PanelDocumentActions.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            PanelDocumentActions.Name = "PanelDocumentActions";
            PanelDocumentActions.Size = new System.Drawing.Size(1484, 92);
            PanelDocumentActions.TabIndex = 0;
            // 
            // BtnExportToWord
            // 
            BtnExportToWord.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            BtnExportToWord.Cursor = System.Windows.Forms.Cursors.Hand;
            BtnExportToWord.Location = new System.Drawing.Point(1225, 31);
            BtnExportToWord.Name = "BtnExportToWord";
            BtnExportToWord.Size = new System.Drawing.Size(123, 34);
            BtnExportToWord.TabIndex = 3;
            BtnExportToWord.Text = "Export To Word";
            BtnExportToWord.UseVisualStyleBackColor = true;
            BtnExportToWord.Click += BtnExportToWord_Click;
            // 
            // BtnPreview
            // 
            BtnPreview.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            BtnPreview.Cursor = System.Windows.Forms.Cursors.Hand;
            BtnPreview.Location = new System.Drawing.Point(975, 31);
            BtnPreview.Name = "BtnPreview";
            BtnPreview.Size = new System.Drawing.Size(123, 34);
            BtnPreview.TabIndex = 1;
            BtnPreview.Text = "Preview";
            BtnPreview.UseVisualStyleBackColor = true;
            BtnPreview.Click += BtnPreview_Click;
            // 
            // BtnProperties
            // 
            BtnProperties.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            BtnProperties.Cursor = System.Windows.Forms.Cursors.Hand;
            BtnProperties.Location = new System.Drawing.Point(850, 31);
            BtnProperties.Name = "BtnProperties";
            BtnProperties.Size = new System.Drawing.Size(123, 34);
            BtnProperties.TabIndex = 0;
            BtnProperties.Text = "Edit Properties";
            BtnProperties.UseVisualStyleBackColor = true;
            BtnProperties.Click += BtnProperties_Click;
            // 
            // BtnSave
            // 
            BtnSave.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            BtnSave.Cursor = System.Windows.Forms.Cursors.Hand;
            BtnSave.Location = new System.Drawing.Point(1100, 31);
            BtnSave.Name = "BtnSave";
            BtnSave.Size = new System.Drawing.Size(123, 34);
            BtnSave.TabIndex = 2;
            BtnSave.Text = "Save";
            BtnSave.UseVisualStyleBackColor = true;
            BtnSave.Click += BtnSave_Click;
            // 
            // LabelApplicationFilePath
            // 
            LabelApplicationFilePath.AutoEllipsis = true;
            LabelApplicationFilePath.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
            LabelApplicationFilePath.Location = new System.Drawing.Point(19, 47);
            LabelApplicationFilePath.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            LabelApplicationFilePath.Name = "LabelApplicationFilePath";
            LabelApplicationFilePath.Size = new System.Drawing.Size(651, 18);
            LabelApplicationFilePath.TabIndex = 1;
            LabelApplicationFilePath.Text = "C:\\Lorvilor\\Applications\\...\\MyApplication";
            // 
            // LabelApplicationInfo
            // 
            LabelApplicationInfo.AutoSize = true;
            LabelApplicationInfo.Font = new System.Drawing.Font("Segoe UI", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point);
            LabelApplicationInfo.Location = new System.Drawing.Point(19, 18);
            LabelApplicationInfo.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            LabelApplicationInfo.Name = "LabelApplicationInfo";
            LabelApplicationInfo.Size = new System.Drawing.Size(231, 20);
            LabelApplicationInfo.TabIndex = 0;
            LabelApplicationInfo.Text = "Application Name [View Name]";
            // 
            // ComposerDialog
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(7F, 15F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            CancelButton = BtnClose;
            ClientSize = new System.Drawing.Size(1488, 707);
            Controls.Add(PanelPreview);
            Controls.Add(PanelProperties);
            Controls.Add(PanelNavigation);
            Controls.Add(PanelDocumentActions);
            Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
            Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
            Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            MinimumSize = new System.Drawing.Size(1336, 746);
            Name = "ComposerDialog";
            Style.MdiChild.IconHorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Center;
            Style.MdiChild.IconVerticalAlignment = System.Windows.Forms.VisualStyles.VerticalAlignment.Center;
            Style.TitleBar.BackColor = System.Drawing.Color.White;
            Style.TitleBar.BottomBorderColor = System.Drawing.Color.White;
            Text = "PELTENOR Application Report Document Editor";
            Load += ComposerDialog_Load;
            Shown += ComposerDialog_Shown;
            ResizeBegin += ComposerDialog_ResizeBegin;
            ResizeEnd += ComposerDialog_ResizeEnd;
            PanelNavigation.ResumeLayout(false);
            PanelProperties.ResumeLayout(false);
            PanelPreview.ResumeLayout(false);
            PanelDocumentActions.ResumeLayout(false);
            PanelDocumentActions.PerformLayout();
            ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.Panel PanelNavigation;
        private System.Windows.Forms.Panel PanelProperties;
        private System.Windows.Forms.Label LabelApplicationInfo;
        private System.Windows.Forms.Button BtnClose;
        private System.Windows.Forms.Button BtnPreview;
        private System.Windows.Forms.Button BtnProperties;
        private System.Windows.Forms.Button BtnSave;
        private System.Windows.Forms.Label LabelApplicationFilePath;
        private PELTENOR.DocComposer.UI.ActionsComposerAreaControl DocumentActionsControl;
        private PELTENOR.DocComposer.UI.NavigationView NavigationView;
        private PELTENOR.DocComposer.UI.Controls.BorderedPanel PanelDocumentActions;
        private PELTENOR.DocComposer.UI.PropertiesView PropertiesView;
        private System.Windows.Forms.Panel PanelPreview;
        private PELTENOR.DocComposer.UI.DocumentView DocumentView;
        private System.Windows.Forms.OpenFileDialog openFileDialog;
        private System.Windows.Forms.Button BtnExportToWord;
    }
}
