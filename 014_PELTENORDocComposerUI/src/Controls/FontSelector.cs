/*
 * Builds one Font from a font-name combo, a size combo and bold, italic and underline toggle
 * buttons. Every change in a child control rebuilds a Font from all of them and assigns it through
 * SelectedFont, whose setter stores it and raises SelectedFontChanged. Assigning SelectedFont from
 * outside writes the font back into the controls under the _updatingControls guard. A null
 * assignment is stored without an event and rebuilt from the controls on the next read.
 */
using System;
using System.Drawing;
using System.Windows.Forms;


namespace PELTENOR.DocComposer.UI.Controls
{
    /// <summary>
    /// A drop-down for font selection.
    /// </summary>
    public partial class FontSelector : UserControl
    {
        public event EventHandler SelectedFontChanged;

        private System.Drawing.Font _selectedFont;

        /// <summary>
        /// True only while the setter writes into the child controls; any setter call made in that
        /// window returns at once.
        /// </summary>
        private bool _updatingControls;


        public FontSelector()
        {
            InitializeComponent();
            fontCombo.Fill();

            _selectedFont = this.Font;
        }


        public System.Drawing.Font SelectedFont
        {
            get
            {
                // Reached after null has been assigned; the rebuilt font is cached so later reads
                // return the same instance.
                if (_selectedFont == null)
                    _selectedFont = CreateFontFromUserSelections();
                return _selectedFont;
            }
            set
            {
                if (_updatingControls || Equals(_selectedFont, value))
                    return;

                _selectedFont = value;
                if (value == null)
                    return;

                // These assignments can raise the child controls' change handlers, which call back
                // into this setter with a font built from the controls; those calls are ignored here.
                _updatingControls = true;
                try
                {
                    fontCombo.Text = value.Name;
                    fontCombo.Font = new System.Drawing.Font(value.FontFamily, fontCombo.Font.Size, value.Style);
                    fontCombo.SelectionLength = 0;

                    checkBtnBold.Checked = value.Bold;
                    checkBtnItalic.Checked = value.Italic;
                    checkBtnUnderline.Checked = value.Underline;

                    // Size is truncated to whole points for the combo text, so a 10.5 point font
                    // shows as "10".
                    comboSize.Text = ((int)value.Size).ToString();
                }
                finally
                {
                    _updatingControls = false;
                }

                SelectedFontChanged?.Invoke(this, EventArgs.Empty);
            }
        }



        System.Drawing.Font CreateFontFromUserSelections()
        {
            if (string.IsNullOrEmpty(fontCombo.Text))
                return this.Font;

            // An empty or non-numeric size falls back to the control's own font size, truncated to
            // an integer.
            if (!int.TryParse(comboSize.Text, out int fontSize))
                fontSize = (int)this.Font.Size;

            FontStyle style = ComputeFontStyle(this.Font.Style);
            return new System.Drawing.Font(fontCombo.Text, fontSize, style);
        }

        FontStyle ComputeFontStyle(FontStyle fallback)
        {
            FontStyle style = FontStyle.Regular;
            if (checkBtnBold.Checked)
                style |= FontStyle.Bold;
            if (checkBtnItalic.Checked)
                style |= FontStyle.Italic;
            if (checkBtnUnderline.Checked)
                style |= FontStyle.Underline;
            // With no toggle checked the control's own style is used, so if this.Font is Bold the
            // result is Bold rather than Regular.
            if (style == FontStyle.Regular)
                style = fallback;

            return style;
        }

        void FontCombo_SelectedIndexChanged(object sender, EventArgs e)
        {
            SelectedFont = CreateFontFromUserSelections();
        }

        void ComboSize_SelectedIndexChanged(object sender, EventArgs e)
        {
            SelectedFont = CreateFontFromUserSelections();
        }

        void CheckBtnBold_CheckedChanged(object sender, EventArgs e)
        {
            SelectedFont = CreateFontFromUserSelections();
        }

        void CheckBtnItalic_CheckedChanged(object sender, EventArgs e)
        {
            SelectedFont = CreateFontFromUserSelections();
        }

        void CheckBtnUnderline_CheckedChanged(object sender, EventArgs e)
        {
            SelectedFont = CreateFontFromUserSelections();
        }

    }
}
