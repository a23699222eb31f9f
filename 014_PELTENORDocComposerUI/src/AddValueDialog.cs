/*
 * Lets the user pick one variable from a filterable list and optionally attach a
 * DocumentFieldFormat before confirming. LoadVariables fills the list from VariablesDataSource and
 * rebuilds it on every filter change. The public Variable properties read the single selected row
 * back by column position. A format is chosen in a type-specific dialog built by
 * CreateFormattingDialog and kept in FieldFormat. FieldFormat is reset to null on every selection
 * change, so a format never carries over to another variable. OK closes the dialog only once a row
 * is selected.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using PELTENOR.DocComposer.UI.Controls;
using PELTENOR.UI.WinForms.Infrastructure;
using Syncfusion.WinForms.Controls;

namespace PELTENOR.DocComposer.UI;

public class AddValueDialog : SfForm
{
    static AddValueDialog()
    {
        ModuleInitializer.Initialize();
    }

    /// <summary>
    /// Null means no formatting: before Apply, after Clear, or after any selection change.
    /// </summary>
    public DocumentFieldFormat FieldFormat { get; private set; }

    /// <summary>
    /// Return the VariableNo of the selected variable
    /// </summary>
    public int VariableNo
    {
        // Parses the V# column (sub-item 0) and returns -1 when nothing is selected.
        get
        {
            if (ListVariables.SelectedItems.Count == 0)
            {
                return -1;
            }

            return int.Parse(ListVariables.SelectedItems[0].Text);
        }
    }

    /// <summary>
    /// Return the Variable Name of the selected variable
    /// </summary>
    public string VariableName
    {
        // Name is sub-item 2, as written by LoadVariables.
        get
        {
            if (ListVariables.SelectedItems.Count == 0)
            {
                return string.Empty;
            }

            return ListVariables.SelectedItems[0].SubItems[2].Text;
        }
    }

    public string VariableType
    {
        // Holds the enum name that LoadVariables wrote with ToString, for example "Numeric";
        // CreateFormattingDialog switches on this text.
        get
        {
            if (ListVariables.SelectedItems.Count == 0)
            {
                return string.Empty;
            }
            return ListVariables.SelectedItems[0].SubItems[1].Text;
        }
    }

    public string VariableUnits
    {
        get
        {
            if (ListVariables.SelectedItems.Count == 0)
            {
                return string.Empty;
            }

            return ListVariables.SelectedItems[0].SubItems[3].Text;
        }
    }

    /// <summary>
    /// The Decimals cell is empty for types without decimals, so a failed parse gives 0, just as no
    /// selection does; this seeds the numeric format dialog.
    /// </summary>
    private int VariableDecimals
    {
        get
        {
            if (ListVariables.SelectedItems.Count == 0)
            {
                return 0;
            }

            var result = int.TryParse(ListVariables.SelectedItems[0].SubItems[4].Text, out int decimals);
            if (result == false)
            {
                return 0;
            }

            return decimals;
        }
    }

    #region Fields

    /// <summary>
    /// The single source that LoadVariables queries on each rebuild.
    /// </summary>
    private readonly VariablesDataSource _variablesDataSource = new();

    #endregion

    #region Constructors

    /// <summary>
    /// The selection handler is attached before the list is filled. UpdateFormattingEnabledState
    /// runs last, so the formatting panel starts disabled while no row is selected.
    /// </summary>
    public AddValueDialog()
    {
        InitializeComponent();
        this.SetFormRuntimeStyle();
        TextFilter.SetWatermark("Search...");
        ListVariables.SelectedIndexChanged += ListVariables_SelectedIndexChanged;
        LoadVariables();
        UpdateFormattingEnabledState();
    }

    #endregion

    #region Methods

    private void ButtonCancel_Click(object sender, EventArgs e)
    {
        DialogResult = DialogResult.Cancel;
        Close();
    }

    private void ButtonOk_Click(object sender, EventArgs e)
    {
        // Without this check, OK could return with VariableNo -1 and an empty VariableName.
        if (ListVariables.SelectedItems.Count == 0)
        {
            MessageBox.Show("Please select a variable to add.", "No Variable Selected",
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            return;
        }

        DialogResult = DialogResult.OK;
        Close();
    }

    private void LoadVariables()
    {
        // Rebuilds the list from scratch, which also drops the current selection; the filter text
        // is lowercased before it reaches GetFilteredVariables.
        ListVariables.Items.Clear();
        var filter = TextFilter.Text.ToLower();

        foreach (var variable in _variablesDataSource.GetFilteredVariables(filter))
        {
            // Sub-items must stay in the order V#, Type, Name, Units, Decimals, because the
            // Variable properties read them by index 0 to 4.
            var item = new ListViewItem(variable.VariableNo.ToString());
                // create the listview item with the variable number as the first column.

            item.SubItems.Add(variable.Type.ToString()); // add the remaining columns from the variable.
            item.SubItems.Add(variable.Name);
            item.SubItems.Add(variable.Units);
            // Only these types show a decimals value; every other row gets an empty cell so that
            // all rows keep five columns.
            if (variable.Type == LegacyCOM.Interop.QWRep60.QWDataFieldTypes.Numeric ||
                variable.Type == LegacyCOM.Interop.QWRep60.QWDataFieldTypes.Calculated ||
                variable.Type == LegacyCOM.Interop.QWRep60.QWDataFieldTypes.DateTime ||
                variable.Type == LegacyCOM.Interop.QWRep60.QWDataFieldTypes.DateTime)
            {
                item.SubItems.Add(variable.Decimals.ToString());
            }
            else
            {
                item.SubItems.Add(string.Empty); // Add an empty cell for decimals if not applicable.
            }

            ListVariables.Items.Add(item);
        }
    }

    private void TextFilter_TextChanged(object sender, EventArgs e)
    {
        LoadVariables();
    }

    private void ListVariables_SelectedIndexChanged(object sender, EventArgs e)
    {
        // Clearing first means a format chosen for one variable is dropped when another row is
        // selected, or when the selection is lost.
        ClearFormatting();
        UpdateFormattingEnabledState();
    }

    private void UpdateFormattingEnabledState()
    {
        // Formatting is available only while the selected row has a non-blank name.
        flowFormatting.Enabled = !string.IsNullOrWhiteSpace(VariableName);
    }

    private void btnApplyFormat_Click(object sender, EventArgs e)
    {
        // On OK, the Apply button is swapped for Edit and Clear, and the label shows the format's
        // text; cancelling leaves FieldFormat and the buttons unchanged.
        using (var dlg = CreateFormattingDialog())
        {
            if (dlg.ShowDialog(this) == DialogResult.OK)
            {
                FieldFormat = dlg.FieldFormat;

                btnApplyFormat.Visible = false;
                btnClearFormat.Visible = true;
                btnEditFormat.Visible = true;
                lblFormat.Visible = true;
                lblFormat.Text = FieldFormat.ToString();
            }
        }
    }

    private void btnEditFormat_Click(object sender, EventArgs e)
    {
        // The dialog opens preloaded with the current format, so the user adjusts it instead of
        // starting over.
        using (var dlg = CreateFormattingDialog(FieldFormat))
        {
            if (dlg.ShowDialog(this) == DialogResult.OK)
            {
                FieldFormat = dlg.FieldFormat;
                lblFormat.Text = FieldFormat.ToString();
            }
        }
    }

    private void btnClearFormat_Click(object sender, EventArgs e)
    {
        ClearFormatting();
    }

    private void ClearFormatting()
    {
        // Also restores the Apply-only button state that the constructor's designer layout starts
        // with.
        FieldFormat = null;

        btnApplyFormat.Visible = true;
        btnClearFormat.Visible = false;
        btnEditFormat.Visible = false;
        lblFormat.Visible = false;
    }

    private IFormattingDialog CreateFormattingDialog(DocumentFieldFormat fieldFormat = null)
    {
        // Builds the caption; for example, a variable named Temp with V# 3 gives "Temp (V3)".
        var fieldName = $"{VariableName} (V{VariableNo})";
        // A Text variable is treated as a date when it is V1 or its units start with DATE[ in any
        // case. It is treated as a time when it is V2 or its units start with TIME[. Otherwise it
        // is treated as plain text.
        switch (VariableType)
        {
            case "Numeric":
            case "Average":
            case "Calculated":
            case "Range":
                // With no existing format, a Numeric row whose Decimals cell reads 2 starts as
                // Number with 2 decimals.
                return new FormattingNumericDialog(fieldName, fieldFormat ??
                    new DocumentFieldFormat { Type = DocumentFieldType.Number, Decimals = VariableDecimals });

            case "Text":
                if (VariableNo == 1 || VariableUnits.StartsWith("DATE[",
                        StringComparison.OrdinalIgnoreCase))
                {
                    return new FormattingDateDialog(fieldName, fieldFormat);
                }
                else if (VariableNo == 2 || VariableUnits.StartsWith("TIME[",
                             StringComparison.OrdinalIgnoreCase))
                {
                    return new FormattingTimeDialog(fieldName, fieldFormat);
                }

                return new FormattingTextDialog(fieldName, fieldFormat);

            // Any type not named above falls back to the text dialog.
            default:
                return new FormattingTextDialog(fieldName, fieldFormat);
        }
    }

    #endregion

    #region Designer

    private System.ComponentModel.IContainer components;
    private HorizontalLine horizontalLine1;
    private Label label1;
    private Button ButtonOk;
    private Button ButtonCancel;
    private TextBox TextFilter;
    private ListView ListVariables;
    private Label label2;
    private ColumnHeader columnHeader1;
    private ColumnHeader columnHeader3;
    private ColumnHeader columnHeader2;
    private FlowLayoutPanel flowFormatting;
    private Button btnApplyFormat;
    private Button btnEditFormat;
    private Button btnClearFormat;
    private Label lblFormat;
    private ColumnHeader columnHeader4;
    private ColumnHeader columnHeader5;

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
        ButtonOk = new Button();
        ButtonCancel = new Button();
        TextFilter = new TextBox();
        ListVariables = new ListView();
        columnHeader1 = new ColumnHeader();
        columnHeader2 = new ColumnHeader();
        columnHeader3 = new ColumnHeader();
        columnHeader4 = new ColumnHeader();
        columnHeader5 = new ColumnHeader();
        label2 = new Label();
        flowFormatting = new FlowLayoutPanel();
        btnApplyFormat = new Button();
        btnEditFormat = new Button();
        btnClearFormat = new Button();
        lblFormat = new Label();
        flowFormatting.SuspendLayout();
        SuspendLayout();

        horizontalLine1.Location = new Point(4, 35);
        horizontalLine1.Name = "horizontalLine1";
        horizontalLine1.Size = new Size(703, 2);
        horizontalLine1.TabIndex = 3;
        horizontalLine1.Text = "horizontalLine1";

        label1.AutoSize = true;
        label1.Font = new Font("Segoe UI", 12F, FontStyle.Bold, GraphicsUnit.Point, 0);
        label1.Location = new Point(0, 11);
        label1.Name = "label1";
        label1.Size = new Size(146, 21);
        label1.TabIndex = 4;
        label1.Text = "Choose a Variable";

        ButtonOk.Location = new Point(486, 315);
        ButtonOk.Name = "ButtonOk";
        ButtonOk.Size = new Size(108, 34);
        ButtonOk.TabIndex = 6;
        ButtonOk.Text = "Add to document";
        ButtonOk.UseVisualStyleBackColor = true;
        ButtonOk.Click += ButtonOk_Click;

        ButtonCancel.DialogResult = DialogResult.Cancel;
        ButtonCancel.Location = new Point(600, 315);
        ButtonCancel.Name = "ButtonCancel";
        ButtonCancel.Size = new Size(108, 34);
        ButtonCancel.TabIndex = 7;
        ButtonCancel.Text = "Cancel";
        ButtonCancel.UseVisualStyleBackColor = true;
        ButtonCancel.Click += ButtonCancel_Click;

        TextFilter.BorderStyle = BorderStyle.FixedSingle;
        TextFilter.Location = new Point(5, 55);
        TextFilter.Name = "TextFilter";
        TextFilter.Size = new Size(703, 22);
        TextFilter.TabIndex = 8;
        TextFilter.TextChanged += TextFilter_TextChanged;

        ListVariables.Columns.AddRange(new[] { columnHeader1, columnHeader2, columnHeader3, columnHeader4, columnHeader5 });
        ListVariables.Cursor = Cursors.Hand;
        ListVariables.FullRowSelect = true;
        ListVariables.GridLines = true;
        ListVariables.HeaderStyle = ColumnHeaderStyle.Nonclickable;
        ListVariables.HideSelection = false;
        ListVariables.Location = new Point(5, 83);
        ListVariables.MultiSelect = false;
        ListVariables.Name = "ListVariables";
        ListVariables.Size = new Size(703, 196);
        ListVariables.TabIndex = 9;
        ListVariables.UseCompatibleStateImageBehavior = false;
        ListVariables.View = View.Details;

        columnHeader1.Text = "V#";
        columnHeader2.Text = "Type";
        columnHeader2.Width = 70;
        columnHeader3.Text = "Name";
        columnHeader3.Width = 300;
        columnHeader4.Text = "Units";
        columnHeader4.Width = 170;
        columnHeader5.Text = "Decimals";
        columnHeader5.Width = 90;

        label2.AutoSize = true;
        label2.Font = new Font("Segoe UI", 8.25F, FontStyle.Italic, GraphicsUnit.Point, 0);
        label2.Location = new Point(5, 282);
        label2.Name = "label2";
        label2.Size = new Size(150, 13);
        label2.TabIndex = 10;
        label2.Text = "* Will select last record's value";

        flowFormatting.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
        flowFormatting.AutoSize = true;
        flowFormatting.AutoSizeMode = AutoSizeMode.GrowAndShrink;
        flowFormatting.Controls.Add(btnApplyFormat);
        flowFormatting.Controls.Add(btnEditFormat);
        flowFormatting.Controls.Add(btnClearFormat);
        flowFormatting.Controls.Add(lblFormat);
        flowFormatting.Location = new Point(5, 312);
        flowFormatting.Name = "flowFormatting";
        flowFormatting.Size = new Size(403, 40);
        flowFormatting.TabIndex = 16;

        btnApplyFormat.Location = new Point(3, 3);
        btnApplyFormat.Name = "btnApplyFormat";
        btnApplyFormat.Size = new Size(108, 34);
        btnApplyFormat.TabIndex = 7;
        btnApplyFormat.Text = "Apply Formatting";
        btnApplyFormat.UseVisualStyleBackColor = true;
        btnApplyFormat.Click += btnApplyFormat_Click;

        btnEditFormat.Location = new Point(117, 3);
        btnEditFormat.Name = "btnEditFormat";
        btnEditFormat.Size = new Size(108, 34);
        btnEditFormat.TabIndex = 8;
        btnEditFormat.Text = "Edit Formatting";
        btnEditFormat.UseVisualStyleBackColor = true;
        btnEditFormat.Visible = false;
        btnEditFormat.Click += btnEditFormat_Click;

        btnClearFormat.Location = new Point(231, 3);
        btnClearFormat.Name = "btnClearFormat";
        btnClearFormat.Size = new Size(108, 34);
        btnClearFormat.TabIndex = 9;
        btnClearFormat.Text = "Clear Formatting";
        btnClearFormat.UseVisualStyleBackColor = true;
        btnClearFormat.Visible = false;
        btnClearFormat.Click += btnClearFormat_Click;

        lblFormat.AutoSize = true;
        lblFormat.Dock = DockStyle.Fill;
        lblFormat.Font = new Font("Segoe UI", 9F, FontStyle.Bold, GraphicsUnit.Point, 0);
        lblFormat.Location = new Point(345, 0);
        lblFormat.Name = "lblFormat";
        lblFormat.Size = new Size(55, 40);
        lblFormat.TabIndex = 10;
        lblFormat.Text = "[Format]";
        lblFormat.TextAlign = ContentAlignment.MiddleLeft;
        lblFormat.Visible = false;

        AutoScaleDimensions = new SizeF(6F, 13F);
        AutoScaleMode = AutoScaleMode.Font;
        CancelButton = ButtonCancel;
        ClientSize = new Size(713, 357);
        Controls.Add(ButtonOk);
        Controls.Add(flowFormatting);
        Controls.Add(label2);
        Controls.Add(ListVariables);
        Controls.Add(TextFilter);
        Controls.Add(ButtonCancel);
        Controls.Add(label1);
        Controls.Add(horizontalLine1);
        Font = new Font("Segoe UI", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
        FormBorderStyle = FormBorderStyle.FixedToolWindow;
        MaximizeBox = false;
        MinimizeBox = false;
        Name = "AddValueDialog";
        ShowIcon = false;
        SizeGripStyle = SizeGripStyle.Hide;
        StartPosition = FormStartPosition.CenterParent;
        Style.MdiChild.IconHorizontalAlignment = HorizontalAlignment.Center;
        Style.MdiChild.IconVerticalAlignment = System.Windows.Forms.VisualStyles.VerticalAlignment.Center;
        Text = "Add Value";
        flowFormatting.ResumeLayout(false);
        flowFormatting.PerformLayout();
        ResumeLayout(false);
        PerformLayout();
    }

    #endregion
}
