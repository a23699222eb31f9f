/*
 * Hosts a TableElementProperties editor for a table document element, which is either a new
 * element or an existing one passed in. Both constructors give the element to ElementProperties.
 * Only the add path's button puts the element into the document's current section and marks it
 * active. The edit constructor hides that button and relabels Cancel as Close.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Syncfusion.WinForms.Controls;
using PELTENOR.UI.WinForms.Infrastructure;

namespace PELTENOR.DocComposer.UI;

public class AddEditTableElementDialog : SfForm
{
    #region Fields

    private readonly TableDocumentElement _element;

    #endregion

    #region Constructors

    /// <summary>
    /// Runs ModuleInitializer.Initialize once, before any instance of this dialog is built.
    /// </summary>
    static AddEditTableElementDialog()
    {
        ModuleInitializer.Initialize();
    }

    /// <summary>
    /// Edit mode works on the given element itself and never calls AddElementToCurrentSection, so
    /// the add button is hidden and taken out of the tab order.
    /// </summary>
    public AddEditTableElementDialog(TableDocumentElement element)
    {
        InitializeComponent();
        this.SetFormRuntimeStyle();
        _element = element;
        ElementProperties.Element = _element;
        Text = "Edit Table";
        ButtonAddText.TabStop = false;
        ButtonAddText.Visible = false;
        ButtonCancel.Text = "Close";
    }

    public AddEditTableElementDialog()
    {
        InitializeComponent();
        this.SetFormRuntimeStyle();
        // Falls back to the form's own font when the document properties give no default font.
        var defaultFont = Font;
        if (ComposerDialog.DocumentProperties.DefaultFont is not null)
        {
            defaultFont = ComposerDialog.DocumentProperties.DefaultFont.ToFont();
        }

        // The name comes from the document controller so the new table does not clash with
        // existing element names.
        _element = new TableDocumentElement
        {
            Name = ComposerDialog.DocumentController.NewUniqueElementName("Table"),
            Font = defaultFont
        };

        ElementProperties.Element = _element;
    }

    #endregion

    #region Methods

    private void ButtonCancel_Click(object sender, EventArgs e)
    {
        Close();
    }

    private void ButtonAddText_Click(object sender, EventArgs e)
    {
        // The element is added to the section first and then marked active; the button's designer
        // DialogResult of OK reaches the caller once the form closes.
        ComposerDialog.DocumentController.AddElementToCurrentSection(_element);
        _element.IsActive = true;
        Close();
    }

    private void AddTableElementDialog_Load(object sender, EventArgs e)
    {
        ElementProperties.SetFocus();
    }

    #endregion

    #region Designer

    private System.ComponentModel.IContainer components;
    private Panel panel2;
    private Button ButtonCancel;
    private Button ButtonAddText;
    private TableElementProperties ElementProperties;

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
        panel2 = new Panel();
        ButtonCancel = new Button();
        ButtonAddText = new Button();
        ElementProperties = new TableElementProperties();
        panel2.SuspendLayout();
        SuspendLayout();

        panel2.Controls.Add(ButtonCancel);
        panel2.Controls.Add(ButtonAddText);
        panel2.Dock = DockStyle.Bottom;
        panel2.Location = new Point(2, 398);
        panel2.Margin = new Padding(5, 3, 5, 3);
        panel2.Name = "panel2";
        panel2.Size = new Size(800, 72);
        panel2.TabIndex = 2;

        ButtonCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
        ButtonCancel.DialogResult = DialogResult.Cancel;
        ButtonCancel.Location = new Point(681, 15);
        ButtonCancel.Margin = new Padding(5, 3, 5, 3);
        ButtonCancel.Name = "ButtonCancel";
        ButtonCancel.Size = new Size(103, 45);
        ButtonCancel.TabIndex = 1;
        ButtonCancel.Text = "Cancel";
        ButtonCancel.UseVisualStyleBackColor = true;
        ButtonCancel.Click += ButtonCancel_Click;

        ButtonAddText.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
        ButtonAddText.DialogResult = DialogResult.OK;
        ButtonAddText.Location = new Point(572, 15);
        ButtonAddText.Margin = new Padding(5, 3, 5, 3);
        ButtonAddText.Name = "ButtonAddText";
        ButtonAddText.Size = new Size(103, 45);
        ButtonAddText.TabIndex = 0;
        ButtonAddText.Text = "Add Table";
        ButtonAddText.UseVisualStyleBackColor = true;
        ButtonAddText.Click += ButtonAddText_Click;

        ElementProperties.CompactMode = false;
        ElementProperties.Dock = DockStyle.Fill;
        ElementProperties.Element = null;
        ElementProperties.Font = new Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point, 0);
        ElementProperties.Location = new Point(2, 2);
        ElementProperties.Margin = new Padding(5, 3, 5, 3);
        ElementProperties.Name = "ElementProperties";
        ElementProperties.Size = new Size(800, 396);
        ElementProperties.TabIndex = 4;

        AutoScaleDimensions = new SizeF(7F, 15F);
        AutoScaleMode = AutoScaleMode.Font;
        ClientSize = new Size(804, 472);
        Controls.Add(ElementProperties);
        Controls.Add(panel2);
        Font = new Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point, 0);
        FormBorderStyle = FormBorderStyle.FixedToolWindow;
        Name = "AddEditTableElementDialog";
        ShowIcon = false;
        StartPosition = FormStartPosition.CenterParent;
        Style.MdiChild.IconHorizontalAlignment = HorizontalAlignment.Center;
        Style.MdiChild.IconVerticalAlignment = System.Windows.Forms.VisualStyles.VerticalAlignment.Center;
        Text = "Add Table";
        Load += AddTableElementDialog_Load;
        panel2.ResumeLayout(false);
        ResumeLayout(false);
    }

    #endregion
}
