/*
 * A property panel that edits one TextDocumentElement: its name, text, font, colours and
 * horizontal alignment. Assigning Element unhooks the previous element, hooks the new one, and
 * copies its values into the controls through RefreshFromElement. Edits in the controls are
 * written back to _element.TextElement by the event handlers. Each EventSuspensionScope pairs a
 * subscribe and an unsubscribe action for one handler, and its Suspend() is used in using blocks
 * so the panel can set control values without those handlers echoing the change back into the
 * element or calling the refresh methods again. Token buttons and paste go through a
 * TextPropertyHandler bound to the element's text box and the editor.
 */
using PELTENOR.DocComposer.UI.Controls;
using PELTENOR.DocComposer.UI.Controls.PropertyHandlers;
using PELTENOR.DocComposer.UI.Utils;
using PELTENOR.Logging;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI
{
    public partial class TextElementProperties : UserControl
    {
        /// <summary>
        /// One suspension scope per control event that the refresh code writes to. Each is created
        /// in InitializeSuspensionScopes, after InitializeComponent has built the controls.
        /// </summary>
        private EventSuspensionScope _fontSelectorFontChangedSuspensionScope;
        private EventSuspensionScope _editTextValueChangedSuspensionScope;
        private EventSuspensionScope _textNameValueChangedSuspensionScope;
        private EventSuspensionScope _chkAlignLeftChangedSuspensionScope;
        private EventSuspensionScope _chkAlignCenterChangedSuspensionScope;
        private EventSuspensionScope _chkAlignRightChangedSuspensionScope;

        private TextDocumentElement _element;

        /// <summary>
        /// Hidden from the designer's property grid because the element is supplied at run time.
        /// </summary>
        [Browsable(false)]
        public TextDocumentElement Element

        {
            get => _element;
            set
            {
                // Assigning the element that is already set returns early, so its events are not
                // unhooked and hooked again and the controls are not reloaded.
                if (_element == value)
                    return;

                // Unwiring must use the old _element before it is replaced, or the old element's
                // Changed subscription would stay attached to this panel.
                UnwireEvents();
                _element = value;
                WireEvents();
                RefreshFromElement();
            }
        }

        #region Event Wiring

        private TextPropertyHandler _textPropertyHandler;

        private static readonly QWLogger _logger = new QWLogger(typeof(TextElementProperties));

        private void WireEvents()
        {
            // Any handler left over from an earlier element is detached and disposed before a new
            // one is made, so only one handler is ever attached to EditTextValue from here.
            if (_textPropertyHandler != null)
            {
                _textPropertyHandler.AfterKeyPressedHandled -= KeyHandler_AfterKeyPressedHandled;
                _textPropertyHandler.AfterPaste -= KeyPropertyHandler_AfterPaste;
                _textPropertyHandler.Dispose();
                _textPropertyHandler = null;
            }

            if (_element != null)
            {
                _element.Changed += Element_Changed;
                // The handler receives both the element's text box and the editor. Its
                // AfterKeyPressedHandled and AfterPaste events feed back into SetFocus and
                // RefreshElementFromControls.
                _textPropertyHandler = new TextPropertyHandler(_element.TextElement, EditTextValue);
                _textPropertyHandler.AfterKeyPressedHandled += KeyHandler_AfterKeyPressedHandled;
                _textPropertyHandler.AfterPaste += KeyPropertyHandler_AfterPaste;
            }
        }

        private void UnwireEvents()
        {
            if (_element != null)
                _element.Changed -= Element_Changed;

            if (_textPropertyHandler != null)
            {
                _textPropertyHandler.AfterKeyPressedHandled -= KeyHandler_AfterKeyPressedHandled;
                _textPropertyHandler.AfterPaste -= KeyPropertyHandler_AfterPaste;
                _textPropertyHandler.Dispose();
                _textPropertyHandler = null;
            }
        }

        /// <summary>
        /// Drops the element and handler subscriptions before the designer components are disposed
        /// and the base control is torn down.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                UnwireEvents();
                _element = null;
                components?.Dispose();
            }

            base.Dispose(disposing);
        }

        #endregion

        public TextElementProperties()
        {
            InitializeComponent();
            InitializeSuspensionScopes();
        }

        private void InitializeSuspensionScopes()
        {
            _fontSelectorFontChangedSuspensionScope = EventSuspensionScope.Create(
                    () => { CtrlFontSelector.SelectedFontChanged += CtrlFontSelector_SelectedFontChanged; },
                    () => { CtrlFontSelector.SelectedFontChanged -= CtrlFontSelector_SelectedFontChanged; }
                );

            _editTextValueChangedSuspensionScope = EventSuspensionScope.Create(
               () => { EditTextValue.TextChanged += EditTextValue_TextChanged; },
               () => { EditTextValue.TextChanged -= EditTextValue_TextChanged; }
           );

            _chkAlignLeftChangedSuspensionScope = EventSuspensionScope.Create(
              () => { CheckAlignLeft.CheckedChanged += CheckAlignLeft_CheckedChanged; },
              () => { CheckAlignLeft.CheckedChanged -= CheckAlignLeft_CheckedChanged; }
          );

            _chkAlignCenterChangedSuspensionScope = EventSuspensionScope.Create(
              () => { CheckAlignCenter.CheckedChanged += CheckAlignCenter_CheckedChanged; },
              () => { CheckAlignCenter.CheckedChanged -= CheckAlignCenter_CheckedChanged; }
          );

            _chkAlignRightChangedSuspensionScope = EventSuspensionScope.Create(
              () => { CheckAlignRight.CheckedChanged += CheckAlignRight_CheckedChanged; },
              () => { CheckAlignRight.CheckedChanged -= CheckAlignRight_CheckedChanged; }
          );

            _textNameValueChangedSuspensionScope = EventSuspensionScope.Create(
            () => { TextName.TextChanged += TextName_TextChanged; },
            () => { TextName.TextChanged -= TextName_TextChanged; }
        );
        }

        /// <summary>
        /// Passes the work to SafeInvoke with the flag set to true. The caret is placed at the end
        /// of the text with no selection, and the box scrolls so the caret is visible. Controls
        /// that cannot take focus are skipped.
        /// </summary>
        public void SetFocus()
        {
            this.SafeInvoke(() =>
                {
                    if (!EditTextValue.CanFocus)
                        return;

                    EditTextValue.Focus();
                    EditTextValue.Select(EditTextValue.Text.Length, 0);
                    EditTextValue.ScrollToCaret();
                },
                true
            );
        }

        #region Refresh Methods 

        private void RefreshFromElement()
        {
            if (_element == null)
                return;

            // Both text handlers are suspended, so loading the element's name and text into the
            // boxes does not write the same values back to the element.
            using (_textNameValueChangedSuspensionScope.Suspend())
            using (_editTextValueChangedSuspensionScope.Suspend())
            {
                TextName.Text = _element.ElementName;
                EditTextValue.Text = _element.TextElement.Text;

                RefreshFont();
                RefreshAlignmentControls();
                RefreshTokenOptions();
                RefreshColorControls();
            }
        }

        private void RefreshColorControls()
        {
            // Color.Empty is shown as black text on white. The editor then copies the button
            // colours, so the editor always matches the buttons.
            if (_element?.TextElement == null)
                return;

            // Set the button colors to match the actual element
            BtnTextColor.ForeColor = _element.TextElement.ForeColor == Color.Empty ? Color.Black : _element.TextElement.ForeColor;
            BtnBackColor.BackColor = _element.TextElement.BackColor == Color.Empty ? Color.White : _element.TextElement.BackColor;

            EditTextValue.ForeColor = BtnTextColor.ForeColor;
            EditTextValue.BackColor = BtnBackColor.BackColor;
        }

        private void RefreshTokenOptions()
        {
            // A new data source is built on each refresh, so the filter button appears only while
            // HasFilterValues reports values at that moment.
            ViewFilterValuesDataSource view = new ViewFilterValuesDataSource();

            BtnFilter.Visible = view.HasFilterValues();
        }

        private void RefreshFont()
        {
            // Falls back to the element's own Font when it has no TextElement.
            Font font = _element.TextElement?.Font ?? _element.Font;

            // Without suspension, setting SelectedFont would fire
            // CtrlFontSelector_SelectedFontChanged. That handler calls RefreshFont again, which
            // would set SelectedFont once more.
            using (_fontSelectorFontChangedSuspensionScope.Suspend())
            {
                CtrlFontSelector.SelectedFont = font;
            }

            EditTextValue.Font = font;
            ForceRefreshTextElement();
        }

        private void ForceRefreshTextElement()
        {
            if (_element == null)
                return;

            // Appends a space and then restores the original text, so after a font change the
            // editor is given new text twice while its value ends unchanged. TextChanged is
            // suspended so the element never receives the temporary trailing space.
            using (_editTextValueChangedSuspensionScope.Suspend())
            {
                string text = EditTextValue.Text;
                EditTextValue.Text = EditTextValue.Text + " ";
                EditTextValue.Text = text;
            }
        }

        private void RefreshAlignmentControls()
        {
            if (_element == null)
                return;

            // All three alignment handlers are suspended. Otherwise setting Checked would call
            // AlignCurrentElement, which calls this method again.
            using (_chkAlignLeftChangedSuspensionScope.Suspend())
            using (_chkAlignCenterChangedSuspensionScope.Suspend())
            using (_chkAlignRightChangedSuspensionScope.Suspend())
            {
                // All boxes are cleared first, so at most one stays checked. An alignment outside
                // the three cases leaves all three unchecked.
                CheckAlignLeft.Checked = false;
                CheckAlignCenter.Checked = false;
                CheckAlignRight.Checked = false;

                switch (_element.TextElement.TextAlign)
                {
                    case HorizontalAlignment.Left:
                        CheckAlignLeft.Checked = true;
                        break;
                    case HorizontalAlignment.Center:
                        CheckAlignCenter.Checked = true;
                        break;
                    case HorizontalAlignment.Right:
                        CheckAlignRight.Checked = true;
                        break;
                }
            }

            EditTextValue.TextAlign = _element.TextElement.TextAlign;
        }

        /// <summary>
        /// Copies the editor's alignment, text, colours and font into the element, one property at
        /// a time, and only where they differ. If anything changed, the controls are reloaded from
        /// the element.
        /// </summary>
        private void RefreshElementFromControls()
        {
            if (_element?.TextElement == null)
                return;

            ReadOnlyTextBoxWithoutCaret textElement = _element.TextElement;
            if (textElement == null)
                return;

            bool refreshElement = false;

            if (textElement.TextAlign != EditTextValue.TextAlign)
            {
                refreshElement = true;
                textElement.TextAlign = EditTextValue.TextAlign;
            }

            if (textElement.Text != EditTextValue.Text)
            {
                refreshElement = true;
                textElement.Text = EditTextValue.Text;
            }

            if (textElement.ForeColor != EditTextValue.ForeColor)
            {
                refreshElement = true;
                textElement.ForeColor = EditTextValue.ForeColor;
            }

            if (textElement.BackColor != EditTextValue.BackColor)
            {
                refreshElement = true;
                textElement.BackColor = EditTextValue.BackColor;
            }

            if (!textElement.Font.Equals(EditTextValue.Font))
            {
                refreshElement = true;
                // The element gets its own clone of the font instead of sharing the editor's Font
                // object.
                textElement.Font = (Font)EditTextValue.Font.Clone();
            }

            if (refreshElement)
                RefreshFromElement();
        }

        #endregion

        #region Alignment Handler

        /// <summary>
        /// Called from any alignment check box change, whether it becomes checked or unchecked. For
        /// example, clicking Center while it is checked unchecks it, but the handler still applies
        /// Center, and RefreshAlignmentControls then checks Center again.
        /// </summary>
        private void AlignCurrentElement(HorizontalAlignment alignment)
        {
            try
            {
                if (_element == null)
                    return;

                _element.TextElement.TextAlign = alignment;
                RefreshAlignmentControls();
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}], Error aligning {alignment}", nameof(AlignCurrentElement), alignment.ToString());
                MessageBox.Show($"Error aligning {alignment}.{Environment.NewLine}{Environment.NewLine}{ex.Message}", "Align", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// A paste that the handler marked as cancelled does not sync. Otherwise the editor's
        /// current state is pushed into the element.
        /// </summary>
        private void KeyPropertyHandler_AfterPaste(object sender, PasteEventArgs e)
        {
            if (e.Cancel)
                return;

            RefreshElementFromControls();
        }

        private void KeyHandler_AfterKeyPressedHandled(object sender, EventArgs e)
        {
            SetFocus();
        }

        /// <summary>
        /// Control characters such as backspace are ignored. Every other key is added to the end of
        /// the editor's text, whatever the caret position, and is marked handled so it is not typed
        /// a second time.
        /// </summary>
        private void TextElement_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (char.IsControl(e.KeyChar))
                return;

            EditTextValue.Text += e.KeyChar.ToString();
            e.Handled = true;
            SetFocus();
        }

        /// <summary>
        /// Fires when the element reports a change, so the panel reloads every control and returns
        /// focus to the editor.
        /// </summary>
        private void Element_Changed(object sender, EventArgs e)
        {
            RefreshFromElement();
            SetFocus();
        }

        private void TextName_TextChanged(object sender, EventArgs e)
        {
            try
            {
                if (_element == null)
                    return;
                // Skips the write when the name already matches, so reloading the same name causes
                // no update.
                if (_element.ElementName == TextName.Text)
                    return;

                _element.ElementName = TextName.Text;
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}], Error updating text element name.", nameof(TextName_TextChanged));
                MessageBox.Show("Error updating text element name." + Environment.NewLine + Environment.NewLine + ex.Message, "Text Element Name", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void EditTextValue_TextChanged(object sender, EventArgs e)
        {
            // The handler suspends its own subscription, so replacing the editor text with the
            // normalized string does not run this method again.
            using (_editTextValueChangedSuspensionScope.Suspend())
            {
                try
                {
                    if (_element == null)
                        return;

                    // If NormalizeNewLines returns a different string, the editor text is replaced
                    // with it before the comparison, and the element receives the normalized text.
                    string fixedText = EditTextValue.Text.NormalizeNewLines();

                    if (EditTextValue.Text != fixedText)
                        EditTextValue.Text = fixedText;

                    if (_element.TextElement.Text != EditTextValue.Text)
                        _element.TextElement.Text = EditTextValue.Text;
                }
                catch (Exception ex)
                {
                    _logger.LogError(ex, "[{name}], Error updating text element value.", nameof(EditTextValue_TextChanged));
                    MessageBox.Show("Error updating text element value." + Environment.NewLine + Environment.NewLine + ex.Message, "Text Element Value", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }

        private void BtnPrompt_Click(object sender, EventArgs e)
        {
            // The token buttons each delegate to _textPropertyHandler, which WireEvents creates
            // for the current element.
            _textPropertyHandler.AddPromptToken();
        }

        private void BtnValue_Click(object sender, EventArgs e)
        {
            _textPropertyHandler.AddVariableValueToken();
        }

        private void BtnAddStatistic_Click(object sender, EventArgs e)
        {
            _textPropertyHandler.AddStatisticToken();
        }

        private void BtnSystem_Click(object sender, EventArgs e)
        {
            _textPropertyHandler.AddSystemToken();
        }

        /// <summary>
        /// Marking Tab as an input key makes WinForms deliver it to KeyDown rather than moving
        /// focus to the next control in the tab order.
        /// </summary>
        private void EditTextValue_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            if (e.KeyCode == Keys.Tab)
            {
                e.IsInputKey = true;
            }
        }

        private void EditTextValue_KeyDown(object sender, KeyEventArgs e)
        {
            // Tab is swallowed here and moves focus to the element itself with its selection
            // length set to zero, instead of inserting a tab character.
            if (e.KeyCode == Keys.Tab)
            {
                e.SuppressKeyPress = true;
                e.Handled = true;

                _element.Focus();
                _element.TextElement.SelectionLength = 0;
            }
        }

        private void BtnFilter_Click(object sender, EventArgs e)
        {
            _textPropertyHandler.AddViewFilterValueToken();
        }

        /// <summary>
        /// The element receives the font chosen by the user. RefreshFont then applies it to the
        /// editor and re-sets the selector under suspension.
        /// </summary>
        private void CtrlFontSelector_SelectedFontChanged(object sender, EventArgs e)
        {
            _element.TextElement.Font = CtrlFontSelector.SelectedFont;
            RefreshFont();
        }

        private void BtnTextColor_Click(object sender, EventArgs e)
        {
            // The picker opens on the current text colour. Only OK updates the button, the editor
            // and the element together, while Cancel leaves all three as they were.
            using (var colorPicker = new ColorPickerDialog())
            {
                colorPicker.SelectedColor = BtnTextColor.ForeColor;
                colorPicker.SetExtraTitleInfo("Foreground Color");

                if (colorPicker.ShowDialog(this) == DialogResult.OK)
                {
                    BtnTextColor.ForeColor = colorPicker.SelectedColor;
                    EditTextValue.ForeColor = colorPicker.SelectedColor;
                    _element.TextElement.ForeColor = colorPicker.SelectedColor;
                }
            }
        }

        private void BtnBackColor_Click(object sender, EventArgs e)
        {
            // Same flow as the text colour, using the button's BackColor as both the starting
            // value and the place the result is shown.
            using (var colorPicker = new ColorPickerDialog())
            {
                colorPicker.SelectedColor = BtnBackColor.BackColor;
                colorPicker.SetExtraTitleInfo("Background Color");

                if (colorPicker.ShowDialog(this) == DialogResult.OK)
                {
                    BtnBackColor.BackColor = colorPicker.SelectedColor;
                    EditTextValue.BackColor = colorPicker.SelectedColor;
                    _element.TextElement.BackColor = colorPicker.SelectedColor;
                }
            }
        }

        /// <summary>
        /// The three alignment handlers differ only in the alignment they pass to
        /// AlignCurrentElement.
        /// </summary>
        private void CheckAlignLeft_CheckedChanged(object sender, EventArgs e)
        {
            AlignCurrentElement(HorizontalAlignment.Left);
        }

        private void CheckAlignCenter_CheckedChanged(object sender, EventArgs e)
        {
            AlignCurrentElement(HorizontalAlignment.Center);
        }

        private void CheckAlignRight_CheckedChanged(object sender, EventArgs e)
        {
            AlignCurrentElement(HorizontalAlignment.Right);
        }

        #endregion
    }
}
