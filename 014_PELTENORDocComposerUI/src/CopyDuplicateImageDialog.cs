using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Syncfusion.WinForms.Controls;
using PELTENOR.UI.WinForms.Infrastructure;

namespace PELTENOR.DocComposer.UI;

/// <summary>
/// Asks what to do when an imported image's name is already taken in the application folder.
/// ResultCode is 1 to keep the existing file, 2 to overwrite it and 3 to copy under the name that
/// GetNewFileName returns.
/// </summary>
public class CopyDuplicateImageDialog : SfForm
{
    private readonly string _existingFilePath;

    public int ResultCode { get; private set; }

    static CopyDuplicateImageDialog()
    {
        ModuleInitializer.Initialize();
    }

    public CopyDuplicateImageDialog(string existingFilePath)
    {
        InitializeComponent();
        this.SetFormRuntimeStyle();

        _existingFilePath = existingFilePath;
        LabelMessage.Text = $"An image named '{Path.GetFileName(existingFilePath)}' already exists in the application folder.";

        // The proposed name is the first "name (n).ext" that is free.
        string folder = Path.GetDirectoryName(existingFilePath) ?? string.Empty;
        string baseName = Path.GetFileNameWithoutExtension(existingFilePath);
        string extension = Path.GetExtension(existingFilePath);
        int counter = 1;
        string newName;
        do
        {
            newName = $"{baseName} ({counter++}){extension}";
        } while (File.Exists(Path.Combine(folder, newName)));
        TextNewName.Text = newName;
    }

    /// <summary>
    /// The file name (no folder) chosen for code 3; an entry without an extension keeps the
    /// original one.
    /// </summary>
    public string GetNewFileName()
    {
        string name = Path.GetFileName(TextNewName.Text.Trim());
        return Path.HasExtension(name) ? name : name + Path.GetExtension(_existingFilePath);
    }

    private void CloseWith(int resultCode)
    {
        ResultCode = resultCode;
        DialogResult = DialogResult.OK;
        Close();
    }

    private void ButtonRename_Click(object sender, EventArgs e)
    {
        if (string.IsNullOrWhiteSpace(TextNewName.Text))
        {
            MessageBox.Show("Please enter a new file name.", "Rename Image", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            return;
        }

        CloseWith(3);
    }

    #region Designer

    private System.ComponentModel.IContainer components;
    private Label LabelMessage;
    private Button ButtonKeep;
    private Button ButtonOverwrite;
    private TextBox TextNewName;
    private Button ButtonRename;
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
        LabelMessage = new Label();
        ButtonKeep = new Button();
        ButtonOverwrite = new Button();
        TextNewName = new TextBox();
        ButtonRename = new Button();
        ButtonCancel = new Button();
        SuspendLayout();

        LabelMessage.Location = new Point(12, 10);
        LabelMessage.Name = "LabelMessage";
        LabelMessage.Size = new Size(396, 40);

        ButtonKeep.Location = new Point(12, 55);
        ButtonKeep.Name = "ButtonKeep";
        ButtonKeep.Size = new Size(195, 32);
        ButtonKeep.TabIndex = 0;
        ButtonKeep.Text = "Use the existing image";
        ButtonKeep.UseVisualStyleBackColor = true;
        ButtonKeep.Click += (s, e) => CloseWith(1);

        ButtonOverwrite.Location = new Point(213, 55);
        ButtonOverwrite.Name = "ButtonOverwrite";
        ButtonOverwrite.Size = new Size(195, 32);
        ButtonOverwrite.TabIndex = 1;
        ButtonOverwrite.Text = "Overwrite the existing image";
        ButtonOverwrite.UseVisualStyleBackColor = true;
        ButtonOverwrite.Click += (s, e) => CloseWith(2);

        TextNewName.Location = new Point(12, 97);
        TextNewName.Name = "TextNewName";
        TextNewName.Size = new Size(195, 23);
        TextNewName.TabIndex = 2;

        ButtonRename.Location = new Point(213, 93);
        ButtonRename.Name = "ButtonRename";
        ButtonRename.Size = new Size(195, 32);
        ButtonRename.TabIndex = 3;
        ButtonRename.Text = "Copy under this name";
        ButtonRename.UseVisualStyleBackColor = true;
        ButtonRename.Click += ButtonRename_Click;

        ButtonCancel.DialogResult = DialogResult.Cancel;
        ButtonCancel.Location = new Point(313, 135);
        ButtonCancel.Name = "ButtonCancel";
        ButtonCancel.Size = new Size(95, 32);
        ButtonCancel.TabIndex = 4;
        ButtonCancel.Text = "Cancel";
        ButtonCancel.UseVisualStyleBackColor = true;

        AutoScaleDimensions = new SizeF(7F, 15F);
        AutoScaleMode = AutoScaleMode.Font;
        CancelButton = ButtonCancel;
        ClientSize = new Size(420, 177);
        Controls.Add(LabelMessage);
        Controls.Add(ButtonKeep);
        Controls.Add(ButtonOverwrite);
        Controls.Add(TextNewName);
        Controls.Add(ButtonRename);
        Controls.Add(ButtonCancel);
        Font = new Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point);
        FormBorderStyle = FormBorderStyle.FixedToolWindow;
        Name = "CopyDuplicateImageDialog";
        ShowIcon = false;
        StartPosition = FormStartPosition.CenterParent;
        Text = "Image Already Exists";
        ResumeLayout(false);
        PerformLayout();
    }

    #endregion
}
