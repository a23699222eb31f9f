using System.ComponentModel;
using PELTENOR.DocComposer.UI.Controls;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI;

public partial class AddDocumentDialog
{
    /// <summary> 
    /// Required designer variable.
    /// </summary>
    private IContainer components = null;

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
        LabelApplicationTitle = new System.Windows.Forms.Label();
        BtnCancel = new System.Windows.Forms.Button();
        LabelApplicationFilepath = new System.Windows.Forms.Label();
        BtnCreateDocument = new System.Windows.Forms.Button();
        BtnAddWordDocument = new System.Windows.Forms.Button();
        label1 = new System.Windows.Forms.Label();
        horizontalLine1 = new HorizontalLine();
        SuspendLayout();
        // 
        // LabelApplicationTitle
        // 
        LabelApplicationTitle.AutoSize = true;
        LabelApplicationTitle.Font = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point);
        LabelApplicationTitle.Location = new System.Drawing.Point(4, 11);
        LabelApplicationTitle.Name = "LabelApplicationTitle";
        LabelApplicationTitle.Size = new System.Drawing.Size(146, 21);
        LabelApplicationTitle.TabIndex = 4;
        LabelApplicationTitle.Text = "[Application title]";
        // 
        // BtnCancel
        // 
        BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        BtnCancel.Location = new System.Drawing.Point(179, 235);
        BtnCancel.Name = "BtnCancel";
        BtnCancel.Size = new System.Drawing.Size(108, 34);
        BtnCancel.TabIndex = 7;
        BtnCancel.Text = "Cancel";
        BtnCancel.UseVisualStyleBackColor = true;
        BtnCancel.Click += BtnCancel_Click;
        // 
        // LabelApplicationFilepath
        // 
        LabelApplicationFilepath.AutoEllipsis = true;
        LabelApplicationFilepath.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
        LabelApplicationFilepath.Location = new System.Drawing.Point(4, 39);
        LabelApplicationFilepath.Name = "LabelApplicationFilepath";
        LabelApplicationFilepath.Size = new System.Drawing.Size(460, 21);
        LabelApplicationFilepath.TabIndex = 8;
        LabelApplicationFilepath.Text = "[Application file path]";
        // 
        // BtnCreateDocument
        // 
        BtnCreateDocument.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        BtnCreateDocument.Location = new System.Drawing.Point(8, 125);
        BtnCreateDocument.Name = "BtnCreateDocument";
        BtnCreateDocument.Size = new System.Drawing.Size(460, 38);
        BtnCreateDocument.TabIndex = 9;
        BtnCreateDocument.Text = "Create a New Document";
        BtnCreateDocument.UseVisualStyleBackColor = true;
        BtnCreateDocument.Click += BtnCreateDocument_Click;
        // 
        // BtnAddWordDocument
        // 
        BtnAddWordDocument.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        BtnAddWordDocument.Location = new System.Drawing.Point(8, 172);
        BtnAddWordDocument.Name = "BtnAddWordDocument";
        BtnAddWordDocument.Size = new System.Drawing.Size(460, 38);
        BtnAddWordDocument.TabIndex = 10;
        BtnAddWordDocument.Text = "Import Existing Word Document";
        BtnAddWordDocument.UseVisualStyleBackColor = true;
        BtnAddWordDocument.Click += BtnAddWordDocument_Click;
        // 
        // label1
        // 
        label1.AutoSize = true;
        label1.Font = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point);
        label1.Location = new System.Drawing.Point(4, 89);
        label1.Name = "label1";
        label1.Size = new System.Drawing.Size(354, 21);
        label1.TabIndex = 11;
        label1.Text = "What kind of document do you want to add ?";
        // 
        // horizontalLine1
        // 
        horizontalLine1.Location = new System.Drawing.Point(8, 71);
        horizontalLine1.Name = "horizontalLine1";
        horizontalLine1.Size = new System.Drawing.Size(461, 2);
        horizontalLine1.TabIndex = 3;
        horizontalLine1.Text = "horizontalLine1";
        // 
        // AddDocumentDialog
        // 
        AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        CancelButton = BtnCancel;
        ClientSize = new System.Drawing.Size(469, 275);
        Controls.Add(label1);
        Controls.Add(BtnAddWordDocument);
        Controls.Add(BtnCreateDocument);
        Controls.Add(LabelApplicationFilepath);
        Controls.Add(BtnCancel);
        Controls.Add(LabelApplicationTitle);
        Controls.Add(horizontalLine1);
        Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
        MaximizeBox = false;
        MinimizeBox = false;
        Name = "AddDocumentDialog";
        ShowIcon = false;
        SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
        StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
        Style.MdiChild.IconHorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Center;
        Style.MdiChild.IconVerticalAlignment = System.Windows.Forms.VisualStyles.VerticalAlignment.Center;
        Text = "Add a New Application Document";
        Load += AddDocumentDialog_Load;
        ResumeLayout(false);
        PerformLayout();
    }

    #endregion

    private HorizontalLine horizontalLine1;
    private System.Windows.Forms.Label LabelApplicationTitle;
    private Button BtnCancel;
    private System.Windows.Forms.Label LabelApplicationFilepath;
    private Button BtnCreateDocument;
    private Button BtnAddWordDocument;
    private System.Windows.Forms.Label label1;
}
