/*
 * Hosts a TableCellProperties panel that fills the form, above a bottom strip with a Close button.
 * The constructor hands the element to the panel, and Load moves focus into it. Close returns
 * DialogResult.Cancel and is also the form's CancelButton, so Escape closes the dialog the same
 * way.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Syncfusion.WinForms.Controls;
using PELTENOR.UI.WinForms.Infrastructure;

namespace PELTENOR.DocComposer.UI;

/// <summary>
/// Edits the current cell of a table in the document; the cell panel works on the table itself,
/// so there is nothing to undo and the only button is Close.
/// </summary>
public class EditTableCellElementDialog : SfForm
{
    static EditTableCellElementDialog()
    {
        // The static constructor runs this before the first dialog of this type is built.
        ModuleInitializer.Initialize();
    }

    public EditTableCellElementDialog(TableDocumentElement element)
    {
        InitializeComponent();
        this.SetFormRuntimeStyle();
        // This must follow InitializeComponent, because ElementProperties exists only after that
        // call.
        ElementProperties.Element = element;
    }

    private void EditTableCellElementDialog_Load(object sender, EventArgs e)
    {
        ElementProperties.SetFocus();
    }

    #region Designer

    private System.ComponentModel.IContainer components;
    private Panel panel2;
    private Button ButtonClose;
    private TableCellProperties ElementProperties;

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
        ButtonClose = new Button();
        ElementProperties = new TableCellProperties();
        panel2.SuspendLayout();
        SuspendLayout();

        panel2.Controls.Add(ButtonClose);
        panel2.Dock = DockStyle.Bottom;
        panel2.Location = new Point(2, 482);
        panel2.Name = "panel2";
        panel2.Size = new Size(503, 62);
        panel2.TabIndex = 2;

        ButtonClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
        ButtonClose.DialogResult = DialogResult.Cancel;
        ButtonClose.Location = new Point(401, 13);
        ButtonClose.Name = "ButtonClose";
        ButtonClose.Size = new Size(88, 39);
        ButtonClose.TabIndex = 1;
        ButtonClose.Text = "Close";
        ButtonClose.UseVisualStyleBackColor = true;

        ElementProperties.Dock = DockStyle.Fill;
        ElementProperties.Font = new Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point);
        ElementProperties.Location = new Point(2, 2);
        ElementProperties.Name = "ElementProperties";
        ElementProperties.Size = new Size(503, 480);
        ElementProperties.TabIndex = 0;

        AutoScaleDimensions = new SizeF(7F, 15F);
        AutoScaleMode = AutoScaleMode.Font;
        CancelButton = ButtonClose;
        ClientSize = new Size(507, 546);
        Controls.Add(ElementProperties);
        Controls.Add(panel2);
        Font = new Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point);
        FormBorderStyle = FormBorderStyle.FixedToolWindow;
        Name = "EditTableCellElementDialog";
        ShowIcon = false;
        StartPosition = FormStartPosition.CenterParent;
        Text = "Edit Cell";
        Load += EditTableCellElementDialog_Load;
        panel2.ResumeLayout(false);
        ResumeLayout(false);
    }

    #endregion
}
