/*
 * Asks the user for a free-text prompt in a multiline box and reports the choice through
 * DialogResult. Prompt reads and writes the text box directly, so a caller can preset it before
 * showing the dialog and read it back afterwards.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using PELTENOR.DocComposer.UI.Controls;
using PELTENOR.UI.WinForms.Infrastructure;
using Syncfusion.WinForms.Controls;

namespace PELTENOR.DocComposer.UI;

public class AddPromptDialog : SfForm
{
    static AddPromptDialog()
    {
        ModuleInitializer.Initialize();
    }

    public string Prompt
    {
        get => TextPrompt.Text;
        set => TextPrompt.Text = value;
    }

    /// <summary>
    /// Constructor
    /// </summary>
    public AddPromptDialog()
    {
        InitializeComponent();
        this.SetFormRuntimeStyle();
    }

    /// <summary>
    /// Method: ButtonCancel_Click
    /// 
    /// Closes the add prompt dialog, without making any changes to the document.
    /// </summary>
    /// <param name="sender">The ButtonCancel button</param>
    /// <param name="e">Additional event parameters</param>
    private void ButtonCancel_Click(object sender, EventArgs e)
    {
        // Escape also reaches this handler because ButtonCancel is the form's CancelButton.
        DialogResult = DialogResult.Cancel;
        Close();
    }

    /// <summary>
    /// Method: ButtonOk_Click
    /// 
    /// Closes the add prompt dialog, committing the changes to the document.
    /// </summary>
    /// <param name="sender">The ButtonOk button</param>
    /// <param name="e">Additional event parameters</param>
    private void ButtonOk_Click(object sender, EventArgs e)
    {
        // ButtonOk has no DialogResult in the designer, so this assignment is what makes
        // ShowDialog return OK.
        DialogResult = DialogResult.OK;
        Close();
    }

    #region Designer

    private System.ComponentModel.IContainer components;
    private HorizontalLine horizontalLine1;
    private Label label1;
    private TextBox TextPrompt;
    private Button ButtonOk;
    private Button ButtonCancel;

    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
        {
            components.Dispose();
        }

        base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
        horizontalLine1 = new HorizontalLine();
        label1 = new Label();
        TextPrompt = new TextBox();
        ButtonOk = new Button();
        ButtonCancel = new Button();
        SuspendLayout();

        horizontalLine1.Location = new Point(4, 35);
        horizontalLine1.Name = "horizontalLine1";
        horizontalLine1.Size = new Size(461, 2);
        horizontalLine1.TabIndex = 3;
        horizontalLine1.Text = "horizontalLine1";

        label1.AutoSize = true;
        label1.Font = new Font("Segoe UI", 12F, FontStyle.Bold, GraphicsUnit.Point, 0);
        label1.Location = new Point(0, 11);
        label1.Name = "label1";
        label1.Size = new Size(234, 21);
        label1.TabIndex = 4;
        label1.Text = "Provide a prompt for the user";

        TextPrompt.BorderStyle = BorderStyle.FixedSingle;
        TextPrompt.Location = new Point(5, 43);
        TextPrompt.Multiline = true;
        TextPrompt.Name = "TextPrompt";
        TextPrompt.Size = new Size(460, 74);
        TextPrompt.TabIndex = 5;

        ButtonOk.Location = new Point(243, 139);
        ButtonOk.Name = "ButtonOk";
        ButtonOk.Size = new Size(108, 34);
        ButtonOk.TabIndex = 6;
        ButtonOk.Text = "Add to document";
        ButtonOk.UseVisualStyleBackColor = true;
        ButtonOk.Click += ButtonOk_Click;

        ButtonCancel.DialogResult = DialogResult.Cancel;
        ButtonCancel.Location = new Point(357, 139);
        ButtonCancel.Name = "ButtonCancel";
        ButtonCancel.Size = new Size(108, 34);
        ButtonCancel.TabIndex = 7;
        ButtonCancel.Text = "Cancel";
        ButtonCancel.UseVisualStyleBackColor = true;
        ButtonCancel.Click += ButtonCancel_Click;

        AutoScaleDimensions = new SizeF(6F, 13F);
        AutoScaleMode = AutoScaleMode.Font;
        CancelButton = ButtonCancel;
        ClientSize = new Size(469, 189);
        Controls.Add(ButtonCancel);
        Controls.Add(ButtonOk);
        Controls.Add(TextPrompt);
        Controls.Add(label1);
        Controls.Add(horizontalLine1);
        Font = new Font("Segoe UI", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
        FormBorderStyle = FormBorderStyle.FixedToolWindow;
        MaximizeBox = false;
        MinimizeBox = false;
        Name = "AddPromptDialog";
        ShowIcon = false;
        SizeGripStyle = SizeGripStyle.Hide;
        StartPosition = FormStartPosition.CenterParent;
        Style.MdiChild.IconHorizontalAlignment = HorizontalAlignment.Center;
        Style.MdiChild.IconVerticalAlignment = System.Windows.Forms.VisualStyles.VerticalAlignment.Center;
        Text = "Add Prompt";
        ResumeLayout(false);
        PerformLayout();
    }

    #endregion
}
