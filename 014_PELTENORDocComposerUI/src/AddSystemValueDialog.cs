/*
 * Shows a searchable list of system values, each with a description, and lets the user pick one
 * and optionally attach a field format to it. Typing in the filter box rebuilds the list from
 * SystemValuesDataSource. A different selection drops any format already chosen, and it enables
 * the formatting panel only while something is selected. The formatting dialog is chosen from the
 * selected value's suffix. After the dialog closes with OK, the caller reads Value and
 * FieldFormat.
 */
using System;
using System.Windows.Forms;
using PELTENOR.DocComposer.UI.Controls;

namespace PELTENOR.DocComposer.UI
{
    public class AddSystemValueDialog : Syncfusion.WinForms.Controls.SfForm
    {
        /// <summary>
        /// Runs the module-wide setup once, before the first dialog is built or any static member
        /// is used.
        /// </summary>
        static AddSystemValueDialog()
        {
            PELTENOR.UI.WinForms.Infrastructure.ModuleInitializer.Initialize();
        }

        /// <summary>
        /// The list allows only one selection, so the first selected item is the whole choice; an
        /// empty string means nothing is selected.
        /// </summary>
        public string Value
        {
            get
            {
                if (ListVariables.SelectedItems.Count == 0)
                {
                    return string.Empty;
                }

                return ListVariables.SelectedItems[0].Text;
            }
        }

        /// <summary>
        /// Stays null until a formatting dialog returns OK, and goes back to null whenever the
        /// format is cleared or the selection changes.
        /// </summary>
        public DocumentFieldFormat FieldFormat { get; private set; }

        private readonly SystemValuesDataSource _systemValuesDataSource = new SystemValuesDataSource();

        public AddSystemValueDialog()
        {
            InitializeComponent();
            PELTENOR.UI.WinForms.Infrastructure.ModuleInitializer.SetFormRuntimeStyle(this);

            TextFilter.SetWatermark("Search...");
            // This handler is subscribed here rather than in InitializeComponent; without it, a
            // format chosen for one value would stay attached after switching to another.
            ListVariables.SelectedIndexChanged += ListVariables_SelectedIndexChanged;
            LoadSystemValues();

            // No item is selected yet, so this disables the formatting panel until the user picks
            // a value.
            UpdateFormattingEnabledState();
        }

        private void ButtonCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        private void ButtonOk_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.OK;
            Close();
        }

        private void LoadSystemValues()
        {
            ListVariables.Items.Clear();

            // The filter is lowercased before it reaches the data source, so "Date" and "date"
            // give the same list.
            var filter = TextFilter.Text.ToLower();

            foreach (var value in _systemValuesDataSource.GetFilteredValues(filter))
            {
                // Item1 becomes the row text that Value returns, and Item2 fills the Description
                // column.
                var item = new ListViewItem(value.Item1);
                item.SubItems.Add(value.Item2);
                ListVariables.Items.Add(item);
            }
        }

        private void TextFilter_TextChanged(object sender, EventArgs e)
        {
            LoadSystemValues();
        }

        private void ListVariables_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The format is cleared because the dialog that built it depends on the old value's
            // suffix.
            ClearFormatting();
            UpdateFormattingEnabledState();
        }

        private void UpdateFormattingEnabledState()
        {
            flowFormatting.Enabled = !string.IsNullOrWhiteSpace(Value);
        }

        /// <summary>
        /// No Value check is needed here, because the panel holding this button is disabled while
        /// Value is empty.
        /// </summary>
        private void btnApplyFormat_Click(object sender, EventArgs e)
        {
            using (var dialog = CreateFormattingDialog())
            {
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    FieldFormat = dialog.FieldFormat;

                    // The Apply button is swapped for Edit and Clear, and the label shows the
                    // format's text; ClearFormatting reverses this.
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
            if (string.IsNullOrWhiteSpace(Value)) return;

            // The current format is passed in so the dialog opens showing it.
            using (var dialog = CreateFormattingDialog(FieldFormat))
            {
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    FieldFormat = dialog.FieldFormat;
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
            FieldFormat = null;

            btnApplyFormat.Visible = true;
            btnClearFormat.Visible = false;
            btnEditFormat.Visible = false;

            lblFormat.Visible = false;
        }

        private IFormattingDialog CreateFormattingDialog(DocumentFieldFormat fieldFormat = null)
        {
            // The suffix test ignores case and checks DATE before TIME. For example, "orderdate"
            // opens the date dialog and "STARTTIME" the time dialog; anything else gets the text
            // dialog.
            if (Value.EndsWith("DATE", StringComparison.OrdinalIgnoreCase))
            {
                return new FormattingDateDialog(Value, fieldFormat);
            }

            if (Value.EndsWith("TIME", StringComparison.OrdinalIgnoreCase))
            {
                return new FormattingTimeDialog(Value, fieldFormat);
            }

            return new FormattingTextDialog(Value, fieldFormat);
        }

        #region Designer-Generated Code

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Releases the unmanaged resources used by the <see cref="AddSystemValueDialog"/> class and
        /// optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">whether to release both managed and unmanaged resources; <see langword="false"/> to
        /// release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            // components is only non-null when the designer created container-owned components.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.horizontalLine1 = new PELTENOR.DocComposer.UI.Controls.HorizontalLine();
            this.label1 = new System.Windows.Forms.Label();
            this.ButtonOk = new System.Windows.Forms.Button();
            this.ButtonCancel = new System.Windows.Forms.Button();
            this.ListVariables = new System.Windows.Forms.ListView();
            this.columnHeader1 = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.columnHeader3 = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.TextFilter = new System.Windows.Forms.TextBox();
            this.flowFormatting = new System.Windows.Forms.FlowLayoutPanel();
            this.btnApplyFormat = new System.Windows.Forms.Button();
            this.btnEditFormat = new System.Windows.Forms.Button();
            this.btnClearFormat = new System.Windows.Forms.Button();
            this.lblFormat = new System.Windows.Forms.Label();
            this.flowFormatting.SuspendLayout();
            this.SuspendLayout();
            // 
            // horizontalLine1
            // 
            this.horizontalLine1.Location = new System.Drawing.Point(4, 35);
            this.horizontalLine1.Name = "horizontalLine1";
            this.horizontalLine1.Size = new System.Drawing.Size(617, 2);
            this.horizontalLine1.TabIndex = 3;
            this.horizontalLine1.Text = "horizontalLine1";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(0, 11);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(182, 21);
            this.label1.TabIndex = 4;
            this.label1.Text = "Choose a system value";
            // 
            // ButtonOk
            // 
            this.ButtonOk.Location = new System.Drawing.Point(399, 238);
            this.ButtonOk.Name = "ButtonOk";
            this.ButtonOk.Size = new System.Drawing.Size(108, 34);
            this.ButtonOk.TabIndex = 6;
            this.ButtonOk.Text = "Add to document";
            this.ButtonOk.UseVisualStyleBackColor = true;
            this.ButtonOk.Click += new System.EventHandler(this.ButtonOk_Click);
            // 
            // ButtonCancel
            // 
            this.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.ButtonCancel.Location = new System.Drawing.Point(513, 238);
            this.ButtonCancel.Name = "ButtonCancel";
            this.ButtonCancel.Size = new System.Drawing.Size(108, 34);
            this.ButtonCancel.TabIndex = 7;
            this.ButtonCancel.Text = "Cancel";
            this.ButtonCancel.UseVisualStyleBackColor = true;
            this.ButtonCancel.Click += new System.EventHandler(this.ButtonCancel_Click);
            // 
            // ListVariables
            // 
            this.ListVariables.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader3});
            this.ListVariables.Cursor = System.Windows.Forms.Cursors.Hand;
            this.ListVariables.FullRowSelect = true;
            this.ListVariables.GridLines = true;
            this.ListVariables.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.ListVariables.HideSelection = false;
            this.ListVariables.Location = new System.Drawing.Point(5, 72);
            this.ListVariables.MultiSelect = false;
            this.ListVariables.Name = "ListVariables";
            this.ListVariables.Size = new System.Drawing.Size(616, 158);
            this.ListVariables.TabIndex = 11;
            this.ListVariables.UseCompatibleStateImageBehavior = false;
            this.ListVariables.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "Value";
            this.columnHeader1.Width = 180;
            // 
            // columnHeader3
            // 
            this.columnHeader3.Text = "Description";
            this.columnHeader3.Width = 400;
            // 
            // TextFilter
            // 
            this.TextFilter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.TextFilter.Location = new System.Drawing.Point(5, 42);
            this.TextFilter.Name = "TextFilter";
            this.TextFilter.Size = new System.Drawing.Size(616, 22);
            this.TextFilter.TabIndex = 10;
            this.TextFilter.TextChanged += new System.EventHandler(this.TextFilter_TextChanged);
            // 
            // flowFormatting
            // 
            this.flowFormatting.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.flowFormatting.AutoSize = true;
            this.flowFormatting.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.flowFormatting.Controls.Add(this.btnApplyFormat);
            this.flowFormatting.Controls.Add(this.btnEditFormat);
            this.flowFormatting.Controls.Add(this.btnClearFormat);
            this.flowFormatting.Controls.Add(this.lblFormat);
            this.flowFormatting.Location = new System.Drawing.Point(5, 236);
            this.flowFormatting.Name = "flowFormatting";
            this.flowFormatting.Size = new System.Drawing.Size(403, 40);
            this.flowFormatting.TabIndex = 15;
            // 
            // btnApplyFormat
            // 
            this.btnApplyFormat.Location = new System.Drawing.Point(3, 3);
            this.btnApplyFormat.Name = "btnApplyFormat";
            this.btnApplyFormat.Size = new System.Drawing.Size(108, 34);
            this.btnApplyFormat.TabIndex = 7;
            this.btnApplyFormat.Text = "Apply Formatting";
            this.btnApplyFormat.UseVisualStyleBackColor = true;
            this.btnApplyFormat.Click += new System.EventHandler(this.btnApplyFormat_Click);
            // 
            // btnEditFormat
            // 
            this.btnEditFormat.Location = new System.Drawing.Point(117, 3);
            this.btnEditFormat.Name = "btnEditFormat";
            this.btnEditFormat.Size = new System.Drawing.Size(108, 34);
            this.btnEditFormat.TabIndex = 8;
            this.btnEditFormat.Text = "Edit Formatting";
            this.btnEditFormat.UseVisualStyleBackColor = true;
            this.btnEditFormat.Visible = false;
            this.btnEditFormat.Click += new System.EventHandler(this.btnEditFormat_Click);
            // 
            // btnClearFormat
            // 
            this.btnClearFormat.Location = new System.Drawing.Point(231, 3);
            this.btnClearFormat.Name = "btnClearFormat";
            this.btnClearFormat.Size = new System.Drawing.Size(108, 34);
            this.btnClearFormat.TabIndex = 9;
            this.btnClearFormat.Text = "Clear Formatting";
            this.btnClearFormat.UseVisualStyleBackColor = true;
            this.btnClearFormat.Visible = false;
            this.btnClearFormat.Click += new System.EventHandler(this.btnClearFormat_Click);
            // 
            // lblFormat
            // 
            this.lblFormat.AutoSize = true;
            this.lblFormat.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblFormat.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblFormat.Location = new System.Drawing.Point(345, 0);
            this.lblFormat.Name = "lblFormat";
            this.lblFormat.Size = new System.Drawing.Size(55, 40);
            this.lblFormat.TabIndex = 10;
            this.lblFormat.Text = "[Format]";
            this.lblFormat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lblFormat.Visible = false;
            // 
            // AddSystemValueDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.ButtonCancel;
            this.ClientSize = new System.Drawing.Size(626, 284);
            this.Controls.Add(this.ButtonOk);
            this.Controls.Add(this.flowFormatting);
            this.Controls.Add(this.ListVariables);
            this.Controls.Add(this.TextFilter);
            this.Controls.Add(this.ButtonCancel);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.horizontalLine1);
            this.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AddSystemValueDialog";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Style.MdiChild.IconHorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Center;
            this.Style.MdiChild.IconVerticalAlignment = System.Windows.Forms.VisualStyles.VerticalAlignment.Center;
            this.Text = "Add System Value";
            this.flowFormatting.ResumeLayout(false);
            this.flowFormatting.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private PELTENOR.DocComposer.UI.Controls.HorizontalLine horizontalLine1;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button ButtonOk;
        private System.Windows.Forms.Button ButtonCancel;
        /// <summary>
        /// Its two columns are Value and Description.
        /// </summary>
        private System.Windows.Forms.ListView ListVariables;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ColumnHeader columnHeader3;
        private System.Windows.Forms.TextBox TextFilter;
        private System.Windows.Forms.FlowLayoutPanel flowFormatting;
        private System.Windows.Forms.Button btnApplyFormat;
        private System.Windows.Forms.Button btnEditFormat;
        private System.Windows.Forms.Button btnClearFormat;
        private System.Windows.Forms.Label lblFormat;

        #endregion
    }
}
