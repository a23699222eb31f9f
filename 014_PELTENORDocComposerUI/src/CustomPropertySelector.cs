using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Syncfusion.WinForms.Controls;
using PELTENOR.UI.WinForms.Infrastructure;

namespace PELTENOR.DocComposer.UI;

/// <summary>
/// Lists a variable's custom properties (name and value) for the V_Property statistic;
/// SelectedPropertyName is the name chosen with OK.
/// </summary>
public class CustomPropertySelector : SfForm
{
    public string SelectedPropertyName { get; private set; } = string.Empty;

    static CustomPropertySelector()
    {
        ModuleInitializer.Initialize();
    }

    public CustomPropertySelector(Dictionary<string, string> properties)
    {
        InitializeComponent();
        this.SetFormRuntimeStyle();

        foreach (var property in properties)
        {
            ListProperties.Items.Add(new ListViewItem(new[] { property.Key, property.Value }));
        }
    }

    private void ButtonOk_Click(object sender, EventArgs e)
    {
        if (ListProperties.SelectedItems.Count == 0)
        {
            MessageBox.Show("Please select a custom property.", "Custom Property", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            return;
        }

        SelectedPropertyName = ListProperties.SelectedItems[0].Text;
        DialogResult = DialogResult.OK;
        Close();
    }

    #region Designer

    private System.ComponentModel.IContainer components;
    private ListView ListProperties;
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
        ListProperties = new ListView();
        ButtonOk = new Button();
        ButtonCancel = new Button();
        SuspendLayout();

        ListProperties.Columns.Add("Property", 150);
        ListProperties.Columns.Add("Value", 200);
        ListProperties.FullRowSelect = true;
        ListProperties.HideSelection = false;
        ListProperties.Location = new Point(10, 10);
        ListProperties.MultiSelect = false;
        ListProperties.Name = "ListProperties";
        ListProperties.Size = new Size(380, 220);
        ListProperties.TabIndex = 0;
        ListProperties.View = View.Details;
        ListProperties.DoubleClick += ButtonOk_Click;

        ButtonOk.Location = new Point(194, 240);
        ButtonOk.Name = "ButtonOk";
        ButtonOk.Size = new Size(95, 32);
        ButtonOk.TabIndex = 1;
        ButtonOk.Text = "OK";
        ButtonOk.UseVisualStyleBackColor = true;
        ButtonOk.Click += ButtonOk_Click;

        ButtonCancel.DialogResult = DialogResult.Cancel;
        ButtonCancel.Location = new Point(295, 240);
        ButtonCancel.Name = "ButtonCancel";
        ButtonCancel.Size = new Size(95, 32);
        ButtonCancel.TabIndex = 2;
        ButtonCancel.Text = "Cancel";
        ButtonCancel.UseVisualStyleBackColor = true;

        AutoScaleDimensions = new SizeF(7F, 15F);
        AutoScaleMode = AutoScaleMode.Font;
        CancelButton = ButtonCancel;
        ClientSize = new Size(400, 282);
        Controls.Add(ListProperties);
        Controls.Add(ButtonOk);
        Controls.Add(ButtonCancel);
        Font = new Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point);
        FormBorderStyle = FormBorderStyle.FixedToolWindow;
        Name = "CustomPropertySelector";
        ShowIcon = false;
        StartPosition = FormStartPosition.CenterParent;
        Text = "Select Custom Property";
        ResumeLayout(false);
    }

    #endregion
}
