/*
 * Dialog that either edits an existing text element of the composer document or builds a new one,
 * which is added to the current section on Add Text. Both constructors give the element to the
 * TextElementProperties control, and the Load handler focuses that control.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Syncfusion.WinForms.Controls;
using PELTENOR.UI.WinForms.Infrastructure;

namespace PELTENOR.DocComposer.UI;

/// <summary>
/// Used in two modes, like the image and table dialogs. The element constructor edits an existing
/// text and hides the Add button. The parameterless one builds a new text that is added only
/// through Add Text.
/// </summary>
public class AddEditTextElementDialog : SfForm
{
    private readonly TextDocumentElement _element;

    /// <summary>
    /// Runs once before the first dialog is created, so module setup is done before any
    /// InitializeComponent call.
    /// </summary>
    static AddEditTextElementDialog()
    {
        ModuleInitializer.Initialize();
    }

    public AddEditTextElementDialog(TextDocumentElement element)
    {
        InitializeComponent();
        this.SetFormRuntimeStyle();
        _element = element;
        ElementProperties.Element = _element;
        Text = "Edit Text";
        // The Add button is hidden and taken out of the tab order, which leaves Close as the only
        // button.
        ButtonAddText.TabStop = false;
        ButtonAddText.Visible = false;
        ButtonCancel.Text = "Close";
    }

    public AddEditTextElementDialog()
    {
        InitializeComponent();
        this.SetFormRuntimeStyle();
        // ComposerDialog's static DocumentController and DocumentProperties must be set before
        // this constructor runs. The element name comes from the controller, with "Text" as its
        // base.
        _element = new TextDocumentElement
        {
            Name = ComposerDialog.DocumentController.NewUniqueElementName("Text")
        };
        // A new text starts in the document's default font when it has one.
        if (ComposerDialog.DocumentProperties.DefaultFont is not null)
        {
            _element.TextElement.Font = ComposerDialog.DocumentProperties.DefaultFont.ToFont();
        }

        ElementProperties.Element = _element;
    }

    private void ButtonCancel_Click(object sender, EventArgs e)
    {
        Close();
    }

    private void ButtonAddText_Click(object sender, EventArgs e)
    {
        // A new text joins the current section only here. Closing any other way discards it.
        ComposerDialog.DocumentController.AddElementToCurrentSection(_element);
        // The Add button carries DialogResult OK, so the caller sees OK after this closes.
        _element.IsActive = true;
        Close();
    }

    private void AddEditTextElementDialog_Load(object sender, EventArgs e)
    {
        ElementProperties.SetFocus();
    }

    #region Designer

    private System.ComponentModel.IContainer components;
    private Panel panel2;
    private Button ButtonCancel;
    private Button ButtonAddText;
    public TextElementProperties ElementProperties;

    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
        {
            components.Dispose();
        }

        base.Dispose(disposing);
    }

    /// <summary>
    /// Cancel carries DialogResult Cancel and is the form's CancelButton, so Escape closes the
    /// dialog in the same way.
    /// </summary>
    private void InitializeComponent()
    {
        panel2 = new Panel();
        ButtonCancel = new Button();
        ButtonAddText = new Button();
        ElementProperties = new TextElementProperties();
        panel2.SuspendLayout();
        SuspendLayout();

        panel2.Controls.Add(ButtonCancel);
        panel2.Controls.Add(ButtonAddText);
        panel2.Dock = DockStyle.Bottom;
        panel2.Location = new Point(2, 482);
        panel2.Name = "panel2";
        panel2.Size = new Size(503, 62);
        panel2.TabIndex = 2;

        ButtonCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
        ButtonCancel.DialogResult = DialogResult.Cancel;
        ButtonCancel.Location = new Point(401, 13);
        ButtonCancel.Name = "ButtonCancel";
        ButtonCancel.Size = new Size(88, 39);
        ButtonCancel.TabIndex = 1;
        ButtonCancel.Text = "Cancel";
        ButtonCancel.UseVisualStyleBackColor = true;
        ButtonCancel.Click += ButtonCancel_Click;

        ButtonAddText.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
        ButtonAddText.DialogResult = DialogResult.OK;
        ButtonAddText.Location = new Point(307, 13);
        ButtonAddText.Name = "ButtonAddText";
        ButtonAddText.Size = new Size(88, 39);
        ButtonAddText.TabIndex = 0;
        ButtonAddText.Text = "Add Text";
        ButtonAddText.UseVisualStyleBackColor = true;
        ButtonAddText.Click += ButtonAddText_Click;

        ElementProperties.Dock = DockStyle.Fill;
        ElementProperties.Element = null;
        ElementProperties.Font = new Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point);
        ElementProperties.Location = new Point(2, 2);
        ElementProperties.Name = "ElementProperties";
        ElementProperties.Padding = new Padding(5);
        ElementProperties.Size = new Size(503, 480);
        ElementProperties.TabIndex = 3;

        AutoScaleDimensions = new SizeF(7F, 15F);
        AutoScaleMode = AutoScaleMode.Font;
        CancelButton = ButtonCancel;
        ClientSize = new Size(507, 546);
        Controls.Add(ElementProperties);
        Controls.Add(panel2);
        Font = new Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point);
        FormBorderStyle = FormBorderStyle.FixedToolWindow;
        Name = "AddEditTextElementDialog";
        ShowIcon = false;
        StartPosition = FormStartPosition.CenterParent;
        Text = "Add Text";
        Load += AddEditTextElementDialog_Load;
        panel2.ResumeLayout(false);
        ResumeLayout(false);
    }

    #endregion
}
