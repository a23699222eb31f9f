using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using PELTENOR.UI.WinForms.Infrastructure;
using Syncfusion.WinForms.Controls;

namespace PELTENOR.DocComposer.UI;

/// <summary>
/// Lets the user pick one of an application's report documents to run; SelectedDocument is its
/// name after OK.
/// </summary>
public class DocumentSelectorDialog : SfForm
{
    public string SelectedDocument => ListDocuments.SelectedItems.Count == 0 ? string.Empty : ListDocuments.SelectedItems[0].Text;

    static DocumentSelectorDialog()
    {
        ModuleInitializer.Initialize();
    }

    public DocumentSelectorDialog(string applicationFileName)
    {
        InitializeComponent();
        this.SetFormRuntimeStyle();

        foreach (var document in new QWDocumentRepository(applicationFileName).GetDocuments().OrderBy(d => d.Name))
        {
            ListDocuments.Items.Add(new ListViewItem(new[] { document.Name, document.ApplicationView }));
        }
        if (ListDocuments.Items.Count > 0)
        {
            ListDocuments.Items[0].Selected = true;
        }
    }

    private void ButtonOk_Click(object sender, EventArgs e)
    {
        if (ListDocuments.SelectedItems.Count == 0)
        {
            MessageBox.Show("Please select a document.", "Select Document", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            return;
        }

        DialogResult = DialogResult.OK;
        Close();
    }

    #region Designer

    private System.ComponentModel.IContainer components;
    private ListView ListDocuments;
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
        ListDocuments = new ListView();
        ButtonOk = new Button();
        ButtonCancel = new Button();
        SuspendLayout();

        ListDocuments.Columns.Add("Document", 220);
        ListDocuments.Columns.Add("View", 150);
        ListDocuments.FullRowSelect = true;
        ListDocuments.HideSelection = false;
        ListDocuments.Location = new Point(10, 10);
        ListDocuments.MultiSelect = false;
        ListDocuments.Name = "ListDocuments";
        ListDocuments.Size = new Size(400, 260);
        ListDocuments.TabIndex = 0;
        ListDocuments.View = View.Details;
        ListDocuments.DoubleClick += ButtonOk_Click;

        ButtonOk.Location = new Point(214, 280);
        ButtonOk.Name = "ButtonOk";
        ButtonOk.Size = new Size(95, 32);
        ButtonOk.TabIndex = 1;
        ButtonOk.Text = "Run";
        ButtonOk.UseVisualStyleBackColor = true;
        ButtonOk.Click += ButtonOk_Click;

        ButtonCancel.DialogResult = DialogResult.Cancel;
        ButtonCancel.Location = new Point(315, 280);
        ButtonCancel.Name = "ButtonCancel";
        ButtonCancel.Size = new Size(95, 32);
        ButtonCancel.TabIndex = 2;
        ButtonCancel.Text = "Cancel";
        ButtonCancel.UseVisualStyleBackColor = true;

        AcceptButton = ButtonOk;
        AutoScaleDimensions = new SizeF(7F, 15F);
        AutoScaleMode = AutoScaleMode.Font;
        CancelButton = ButtonCancel;
        ClientSize = new Size(420, 322);
        Controls.Add(ListDocuments);
        Controls.Add(ButtonOk);
        Controls.Add(ButtonCancel);
        Font = new Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point);
        FormBorderStyle = FormBorderStyle.FixedToolWindow;
        Name = "DocumentSelectorDialog";
        ShowIcon = false;
        StartPosition = FormStartPosition.CenterScreen;
        Text = "Select Document";
        ResumeLayout(false);
    }

    #endregion
}
