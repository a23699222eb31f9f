using System.ComponentModel;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI;

public partial class ActionsComposerAreaControl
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

    #region Component Designer generated code
    /// <summary> 
    /// Required method for Designer support - do not modify 
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
        BtnAddText = new System.Windows.Forms.Button();
        BtnAddImage = new System.Windows.Forms.Button();
        BtnAddTable = new System.Windows.Forms.Button();
        AreaControls.SuspendLayout();
        SuspendLayout();
        // 
        // LabelTitle
        // 
        LabelTitle.Size = new System.Drawing.Size(198, 27);
        LabelTitle.Text = "Library";
        // 
        // AreaControls
        // 
        AreaControls.BackColor = System.Drawing.SystemColors.Control;
        AreaControls.BorderColor = System.Drawing.Color.Empty;
        AreaControls.Controls.Add(BtnAddTable);
        AreaControls.Controls.Add(BtnAddImage);
        AreaControls.Controls.Add(BtnAddText);
        AreaControls.Padding = new Padding(3);
        AreaControls.Size = new System.Drawing.Size(198, 186);
        // 
        // BtnAddText
        // 
        BtnAddText.Anchor = AnchorStyles.None;
        BtnAddText.Cursor = Cursors.Hand;
        BtnAddText.Image = Properties.Resources.TextElement;
        BtnAddText.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
        BtnAddText.Location = new System.Drawing.Point(8, 27);
        BtnAddText.Margin = new Padding(7);
        BtnAddText.Name = "BtnAddText";
        BtnAddText.Padding = new Padding(2);
        BtnAddText.Size = new System.Drawing.Size(157, 42);
        BtnAddText.TabIndex = 1;
        BtnAddText.Text = "Add Text";
        BtnAddText.UseVisualStyleBackColor = true;
        BtnAddText.Click += BtnAddText_Click;
        // 
        // BtnAddImage
        // 
        BtnAddImage.Anchor = AnchorStyles.None;
        BtnAddImage.Cursor = Cursors.Hand;
        BtnAddImage.Image = Properties.Resources.ImageElement;
        BtnAddImage.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
        BtnAddImage.Location = new System.Drawing.Point(8, 72);
        BtnAddImage.Margin = new Padding(7);
        BtnAddImage.Name = "BtnAddImage";
        BtnAddImage.Padding = new Padding(2);
        BtnAddImage.Size = new System.Drawing.Size(157, 42);
        BtnAddImage.TabIndex = 2;
        BtnAddImage.Text = "Add Image";
        BtnAddImage.UseVisualStyleBackColor = true;
        BtnAddImage.Click += BtnAddImage_Click;
        // 
        // BtnAddTable
        // 
        BtnAddTable.Anchor = AnchorStyles.None;
        BtnAddTable.Cursor = Cursors.Hand;
        BtnAddTable.Image = Properties.Resources.TableElement;
        BtnAddTable.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
        BtnAddTable.Location = new System.Drawing.Point(8, 117);
        BtnAddTable.Margin = new Padding(7);
        BtnAddTable.Name = "BtnAddTable";
        BtnAddTable.Padding = new Padding(2);
        BtnAddTable.Size = new System.Drawing.Size(157, 42);
        BtnAddTable.TabIndex = 3;
        BtnAddTable.Text = "Add Table";
        BtnAddTable.UseVisualStyleBackColor = true;
        BtnAddTable.Click += BtnAddTable_Click;
        // 
        // ActionsComposerAreaControl
        // 
        AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
        AutoScaleMode = AutoScaleMode.Font;
        BorderColor = System.Drawing.Color.Empty;
        Caption = "Library";
        Name = "ActionsComposerAreaControl";
        ShowOpenDialog = false;
        Size = new System.Drawing.Size(198, 213);
        AreaControls.ResumeLayout(false);
        ResumeLayout(false);
    }
    #endregion

    private Button BtnAddText;
    private Button BtnAddImage;
    private Button BtnAddTable;
}
