/*
 * Drives a single-line or large text box for Text and Lookup fields and shows a live "n of max"
 * counter. Configure picks the box once, by MaxLength. Value and SetValue both work on whichever
 * box is visible, so Configure shows the chosen box before loading the initial value. Protected
 * fields stay read-only until Unprotect.
 */
using System;
using System.Collections.Generic;
using PELTENOR.LegacyCOM.Interop.QWRep60;
using PELTENOR.Shared;
using PELTENOR.UI.WinForms.Controls;

namespace PELTENOR.UI.WinForms.Features.DataEntry
{
    /// <summary>
    /// Manages text-based input for PELTENOR data entry fields.
    /// </summary>
    public class InputHandlerText : IInputHandler
    {
        private readonly QWDataFieldWrapper _variable;
        private readonly System.Windows.Forms.TextBox _inputTextControl;
        private readonly System.Windows.Forms.TextBox _inputLargeTextControl;
        private readonly System.Windows.Forms.Label _textInputSize;
        private readonly System.Windows.Forms.Panel _textInputPanel;
        private bool _readOnly;

        /// <inheritdoc />
        public System.Windows.Forms.Control InitialFocus => null;

        /// <inheritdoc />
        public bool ReadOnly
        {
            get => _readOnly;
            private set
            {
                // Both boxes are toggled together, so the state holds whichever one Configure
                // shows.
                if (_readOnly == value) return;
                _readOnly = value;
                _inputTextControl.Enabled = !_readOnly;
                _inputLargeTextControl.Enabled = !_readOnly;
            }
        }

        /// <summary>
        /// Gets the reason why the input is read-only.
        /// </summary>
        public string ReadOnlyReason => string.Empty;

        /// <inheritdoc />
        public string Value
        {
            get
            {
                if (_inputTextControl.Visible)
                {
                    return _inputTextControl.Text;
                }
                return _inputLargeTextControl.Text;
            }
            set
            {
                // Writes from callers are ignored while read-only; Configure loads the initial
                // value through SetValue directly, so read-only fields still show it.
                if (ReadOnly) return;
                SetValue(value);
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="InputHandlerText"/> class.
        /// </summary>
        /// <param name="variable">The PELTENOR data field wrapper.</param>
        /// <param name="panelTextInput">The panel containing the text controls.</param>
        public InputHandlerText(
            QWDataFieldWrapper variable,
            System.Windows.Forms.Panel panelTextInput)
        {
            // Required controls are looked up by name on the panel; a missing or wrongly typed one
            // fails construction with ArgumentNullException.
            _variable = variable ?? throw new ArgumentNullException(nameof(variable), "Variable cannot be null.");
            _textInputPanel = panelTextInput ?? throw new ArgumentNullException(nameof(panelTextInput), "Text input panel cannot be null.");
            _inputTextControl = _textInputPanel.FindControl("inputText") as System.Windows.Forms.TextBox ?? throw new ArgumentNullException(nameof(_inputTextControl), "Small text control cannot be null.");
            _inputLargeTextControl = _textInputPanel.FindControl("inputLargeText") as System.Windows.Forms.TextBox ?? throw new ArgumentNullException(nameof(_inputLargeTextControl), "Large text control cannot be null.");
            _textInputSize = _textInputPanel.FindControl("lblTextInputSize") as System.Windows.Forms.Label ?? throw new ArgumentNullException(nameof(_textInputSize), "Input size control cannot be null.");
        }

        /// <summary>
        /// Null becomes empty text. The visible small box gets the text and focus; otherwise the
        /// large box does.
        /// </summary>
        private void SetValue(string value)
        {
            if (_inputTextControl.Visible)
            {
                _inputTextControl.Text = value ?? string.Empty;
                _inputTextControl.Focus();
            }
            else
            {
                _inputLargeTextControl.Text = value ?? string.Empty;
                _inputLargeTextControl.Focus();
            }
        }

        /// <inheritdoc />
        public string GetFormattedValueForOutputFile()
        {
            // Quotes the value after FormatAsFixedWidth sizes it to the field's MaxLength.
            return $"\"{Value.FormatAsFixedWidth(_variable.MaxLength)}\"";
        }

        /// <inheritdoc />
        public bool Configure(string initialValue)
        {
            // Returns false for any other field type, leaving the panel hidden.
            if (_variable.Type != QWDataFieldTypes.Text &&
                _variable.Type != QWDataFieldTypes.Lookup) return false;
            _textInputPanel.Visible = true;

            // Lookup fields start read-only; Unprotect returns early for unprotected fields, so an
            // unprotected Lookup field stays read-only.
            this.ReadOnly = _variable.Protected || _variable.Type == QWDataFieldTypes.Lookup;
            System.Windows.Forms.TextBox textControl;
            // Fields under 40 characters use the single-line box, and 40 or more use the large
            // box. Example: MaxLength 20 with "abc" shows "3 of 20".
            if (_variable.MaxLength < 40)
            {
                this._inputTextControl.TextChanged += (s, e) =>
                {
                    _textInputSize.Text = $"{_inputTextControl.TextLength} of {_variable.MaxLength}";
                };
                textControl = _inputTextControl;
            }
            else
            {
                this._inputLargeTextControl.TextChanged += (s, e) =>
                {
                    // Line breaks, for example from pasting, are stripped so the value stays on
                    // one line, and the caret is restored, clamped to the shorter text. Replacing
                    // Text raises TextChanged again, which then finds no breaks and only updates
                    // the counter.
                    if (_inputLargeTextControl.Text.IndexOfAny(new []{'\r', '\n'}) >= 0)
                    {
                        int selectionStart = this._inputLargeTextControl.SelectionStart;
                        _inputLargeTextControl.Text = _inputLargeTextControl.Text.Replace("\r", string.Empty).Replace("\n", string.Empty);
                        this._inputLargeTextControl.SelectionStart = Math.Min(selectionStart, this._inputLargeTextControl.Text.Length);
                    }
                    _textInputSize.Text = $"{_inputLargeTextControl.TextLength} of {_variable.MaxLength}";
                };
                this._inputLargeTextControl.KeyPress += (s, e) =>
                {
                    // Enter is swallowed so that typing it inserts no line break.
                    if (e.KeyChar == '\r')
                    {
                        e.Handled = true;
                    }
                };
                textControl = _inputLargeTextControl;
            }
            // Must be shown before SetValue, which writes to whichever box is visible.
            textControl.Visible = true;
            this.SetValue(initialValue);
            textControl.MaxLength = _variable.MaxLength;
            textControl.CharacterCasing = _variable.UpperCase ? System.Windows.Forms.CharacterCasing.Upper : System.Windows.Forms.CharacterCasing.Normal;
            // Sets the counter explicitly because SetValue raises no TextChanged when the text
            // does not change, for example an empty initial value.
            _textInputSize.Text = $"{textControl.TextLength} of {_variable.MaxLength}";

            return true;
        }

        /// <inheritdoc />
        public string GetValidationError()
        {
            // Text input has no validation rule, so every value is reported valid.
            return string.Empty;
        }
        /// <inheritdoc />
        public void Unprotect()
        {
            // Has no effect on unprotected fields; for protected ones it lifts read-only and
            // focuses the visible box.
            if (!_variable.Protected) return;
            this.ReadOnly = false;
            if (_inputTextControl.Visible)
            {
                this._inputTextControl.Focus();
            }
            else
            {
                this._inputLargeTextControl.Focus();
            }
        }

        /// <inheritdoc />
        public void ResetProtected()
        {
            // Restores the read-only state that Unprotect lifted, only for protected fields.
            if (!_variable.Protected) return;
            this.ReadOnly = true;
        }

        /// <inheritdoc />
        public IReadOnlyDictionary<int, string> GetUpdatedValues(QWRepositoryWrapper repository)
        {
            // Returns one entry, keyed by the field's application variable number, holding the
            // current Value.
            return new Dictionary<int, string>
            {
                { this._variable.ApplicationVariableNo, this.Value },
            };
        }
    }
}
