using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI;

public partial class AddEditImageElementDialog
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

    private Button ButtonAddText;

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
        panel2 = new Panel();
        ButtonCancel = new Button();
        ButtonAddText = new Button();
        ElementProperties = new ImageElementProperties();
        panel2.SuspendLayout();
        SuspendLayout();
        // 
        // panel2
        // 
        panel2.Controls.Add(ButtonCancel);
        panel2.Controls.Add(ButtonAddText);
        panel2.Dock = DockStyle.Bottom;
        panel2.Location = new Point(2, 362);
        panel2.Margin = new Padding(4, 3, 4, 3);
        panel2.Name = "panel2";
        panel2.Size = new System.Drawing.Size(503, 62);
        panel2.TabIndex = 2;
        // 
        // ButtonCancel
        // 
        ButtonCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
        ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        ButtonCancel.Location = new Point(401, 13);
        ButtonCancel.Margin = new Padding(4, 3, 4, 3);
        ButtonCancel.Name = "ButtonCancel";
        ButtonCancel.Size = new System.Drawing.Size(88, 39);
        ButtonCancel.TabIndex = 1;
        ButtonCancel.Text = "Cancel";
        ButtonCancel.UseVisualStyleBackColor = true;
        ButtonCancel.Click += ButtonCancel_Click;
        // 
        // ButtonAddText
        // 
        ButtonAddText.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
        ButtonAddText.DialogResult = System.Windows.Forms.DialogResult.OK;
        ButtonAddText.Location = new Point(307, 13);
        ButtonAddText.Margin = new Padding(4, 3, 4, 3);
        ButtonAddText.Name = "ButtonAddText";
        ButtonAddText.Size = new System.Drawing.Size(88, 39);
        ButtonAddText.TabIndex = 0;
        ButtonAddText.Text = "Add Image";
        ButtonAddText.UseVisualStyleBackColor = true;
        ButtonAddText.Click += ButtonAddText_Click;
        // 
        // ElementProperties
        // 
        ElementProperties.Dock = DockStyle.Fill;
        ElementProperties.Element = null;
        ElementProperties.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
        ElementProperties.Location = new Point(2, 2);
        ElementProperties.Margin = new Padding(4, 3, 4, 3);
        ElementProperties.Name = "ElementProperties";
        ElementProperties.Size = new System.Drawing.Size(503, 360);
        ElementProperties.TabIndex = 3;
        // 
        // AddEditImageElementDialog
        // 
        AutoScaleDimensions = new SizeF(7F, 15F);
        AutoScaleMode = AutoScaleMode.Font;
        CancelButton = ButtonCancel;
        ClientSize = new Size(507, 426);
        Controls.Add(ElementProperties);
        Controls.Add(panel2);
        Font = new Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
        FormBorderStyle = FormBorderStyle.FixedToolWindow;
        Margin = new Padding(4, 3, 4, 3);
        Name = "AddEditImageElementDialog";
        ShowIcon = false;
        StartPosition = FormStartPosition.CenterParent;
        Style.MdiChild.IconHorizontalAlignment = HorizontalAlignment.Center;
        Style.MdiChild.IconVerticalAlignment = System.Windows.Forms.VisualStyles.VerticalAlignment.Center;
        Text = "Add Image";
        Load += AddEditImageElementDialog_Load;
        panel2.ResumeLayout(false);
        ResumeLayout(false);
    }

    #endregion

    private Panel panel2;
    private Button ButtonCancel;
    public ImageElementProperties ElementProperties;
}
