using System;
using System.Drawing;
using System.Windows.Forms;
using Syncfusion.WinForms.Controls;
using PELTENOR.UI.WinForms.Infrastructure;

namespace PELTENOR.DocComposer.UI;

/// <summary>
/// Picks one colour from a palette, or any colour through Custom. SelectedColor is read by the
/// caller after OK.
/// </summary>
public class ColorPickerDialog : SfForm
{
    private static readonly Color[] Palette =
    {
        Color.Black, Color.DimGray, Color.Gray, Color.DarkGray, Color.LightGray, Color.White,
        Color.DarkRed, Color.Red, Color.Orange, Color.Gold, Color.Yellow, Color.LightYellow,
        Color.DarkGreen, Color.Green, Color.LimeGreen, Color.LightGreen, Color.Teal, Color.FromArgb(84, 196, 196),
        Color.Navy, Color.Blue, Color.FromArgb(0, 122, 204), Color.LightSkyBlue, Color.Purple, Color.Violet
    };

    private Color _selectedColor = Color.Black;

    static ColorPickerDialog()
    {
        ModuleInitializer.Initialize();
    }

    public ColorPickerDialog()
    {
        InitializeComponent();
        this.SetFormRuntimeStyle();

        foreach (var color in Palette)
        {
            var swatch = new Button { BackColor = color, Size = new Size(28, 28), Margin = new Padding(2), FlatStyle = FlatStyle.Flat, Tag = color };
            swatch.Click += (s, e) => SelectedColor = (Color)((Button)s).Tag;
            swatch.DoubleClick += (s, e) => ButtonOk.PerformClick();
            PanelPalette.Controls.Add(swatch);
        }
    }

    public Color SelectedColor
    {
        get => _selectedColor;
        set
        {
            _selectedColor = value;
            PanelPreview.BackColor = value;
        }
    }

    /// <summary>
    /// Adds what the colour is for to the title, e.g. "Select Color - Background Color".
    /// </summary>
    public void SetExtraTitleInfo(string extraInfo)
    {
        Text = string.IsNullOrEmpty(extraInfo) ? "Select Color" : "Select Color - " + extraInfo;
    }

    private void ButtonCustom_Click(object sender, EventArgs e)
    {
        using var dialog = new ColorDialog { Color = SelectedColor, FullOpen = true };
        if (dialog.ShowDialog(this) == DialogResult.OK)
            SelectedColor = dialog.Color;
    }

    #region Designer

    private System.ComponentModel.IContainer components;
    private FlowLayoutPanel PanelPalette;
    private Panel PanelPreview;
    private Button ButtonCustom;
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
        PanelPalette = new FlowLayoutPanel();
        PanelPreview = new Panel();
        ButtonCustom = new Button();
        ButtonOk = new Button();
        ButtonCancel = new Button();
        SuspendLayout();

        PanelPalette.Location = new Point(10, 10);
        PanelPalette.Name = "PanelPalette";
        PanelPalette.Size = new Size(196, 130);
        PanelPalette.TabIndex = 0;

        PanelPreview.BorderStyle = BorderStyle.FixedSingle;
        PanelPreview.Location = new Point(10, 150);
        PanelPreview.Name = "PanelPreview";
        PanelPreview.Size = new Size(60, 30);

        ButtonCustom.Location = new Point(80, 150);
        ButtonCustom.Name = "ButtonCustom";
        ButtonCustom.Size = new Size(126, 30);
        ButtonCustom.TabIndex = 1;
        ButtonCustom.Text = "Custom...";
        ButtonCustom.UseVisualStyleBackColor = true;
        ButtonCustom.Click += ButtonCustom_Click;

        ButtonOk.DialogResult = DialogResult.OK;
        ButtonOk.Location = new Point(10, 192);
        ButtonOk.Name = "ButtonOk";
        ButtonOk.Size = new Size(95, 32);
        ButtonOk.TabIndex = 2;
        ButtonOk.Text = "OK";
        ButtonOk.UseVisualStyleBackColor = true;

        ButtonCancel.DialogResult = DialogResult.Cancel;
        ButtonCancel.Location = new Point(111, 192);
        ButtonCancel.Name = "ButtonCancel";
        ButtonCancel.Size = new Size(95, 32);
        ButtonCancel.TabIndex = 3;
        ButtonCancel.Text = "Cancel";
        ButtonCancel.UseVisualStyleBackColor = true;

        AcceptButton = ButtonOk;
        AutoScaleDimensions = new SizeF(7F, 15F);
        AutoScaleMode = AutoScaleMode.Font;
        CancelButton = ButtonCancel;
        ClientSize = new Size(216, 234);
        Controls.Add(PanelPalette);
        Controls.Add(PanelPreview);
        Controls.Add(ButtonCustom);
        Controls.Add(ButtonOk);
        Controls.Add(ButtonCancel);
        Font = new Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point);
        FormBorderStyle = FormBorderStyle.FixedToolWindow;
        Name = "ColorPickerDialog";
        ShowIcon = false;
        StartPosition = FormStartPosition.CenterParent;
        Text = "Select Color";
        ResumeLayout(false);
    }

    #endregion
}
