/*
 * Edits a time-of-day field through a masked text box found by name inside a shared panel, always
 * in the 24-hour HH:mm:ss form. Configure must run first: it rejects unsupported fields, converts
 * a legacy 12-hour initial value, sets the mask, the size and format labels, and sets the
 * read-only state from the field's protection. Value, validation and the output methods then read
 * the box. Unprotect and ResetProtected toggle editing and re-run the Now button setup, which
 * attaches its click handler only once.
 */
using PELTENOR.LegacyCOM.Interop.QWRep60;
using PELTENOR.Shared;
using PELTENOR.UI.WinForms.Controls;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace PELTENOR.UI.WinForms.Features.DataEntry
{
    public class InputHanlderTime : IInputHandler
    {
        /// <summary>
        /// Used for parsing, normalizing, the format hint label and the validation message, so it
        /// must stay in step with DATA_ENTRY_MASK.
        /// </summary>
        private const string DATA_ENTRY_FORMAT = "HH:mm:ss";
        /// <summary>
        /// Escaped colons are literal separators and each 0 slot requires a digit, leaving six
        /// digits to fill.
        /// </summary>
        private const string DATA_ENTRY_MASK = @"00\:00\:00";

        private readonly QWDataFieldWrapper _variable;
        private readonly MaskedTextBox _maskedInputTextControl;
        private readonly Label _maskedTextInputSize;
        private readonly Panel _maskedTextInputPanel;
        private readonly Label _maskedTextFormat;
        private readonly Label _invalidValue;

        private bool _readOnly;
        private readonly Button _buttonNow;
        /// <summary>
        /// Keeps the Now button's Click handler from being attached again each time
        /// ConfigureHelperButtons runs after a protection toggle.
        /// </summary>
        private bool _helperButtonsConfigured;
        /// <summary>
        /// Raw value passed to Configure, saved before legacy conversion; Value falls back to it
        /// when the box holds an unparseable time.
        /// </summary>
        private string _initialValue;

        public Control InitialFocus => null;

        public bool ReadOnly
        {
            get => _readOnly;
            private set
            {
                // Skipping an unchanged value avoids re-setting Enabled on the box.
                if (_readOnly == value) return;
                _readOnly = value;
                _maskedInputTextControl.Enabled = !_readOnly;
            }
        }

        public string ReadOnlyReason => string.Empty;

        public string Value
        {
            get
            {
                // Empty or whitespace input is returned untouched and a parseable time is
                // re-rendered as HH:mm:ss; anything else, such as "25:00:00", yields the original
                // Configure value rather than the typed text.
                var value = _maskedInputTextControl.GetMaskedTextBoxValue();

                if (string.IsNullOrWhiteSpace(value))
                    return value;

                if (DateTime.TryParseExact(value, DATA_ENTRY_FORMAT,
                                           CultureInfo.InvariantCulture,
                                           DateTimeStyles.None, out var dt))
                {
                    return dt.ToString(DATA_ENTRY_FORMAT, CultureInfo.InvariantCulture);
                }

                return _initialValue;
            }
            set
            {
                // Writes are dropped while read-only, so a protected field keeps its value.
                if (ReadOnly) return;
                SetValue(value);
            }
        }

        public InputHanlderTime(QWDataFieldWrapper variable, Panel maskedTextInputPanel)
        {
            // Each control is looked up by name in the panel; a missing control or one of another
            // type throws here rather than later.
            _variable = variable ?? throw new ArgumentNullException(nameof(variable), "Variable cannot be null.");
            _maskedTextInputPanel = maskedTextInputPanel ?? throw new ArgumentNullException(nameof(maskedTextInputPanel), "Masked text input panel cannot be null.");
            _maskedInputTextControl = _maskedTextInputPanel.FindControl("inputMaskedText") as MaskedTextBox ?? throw new ArgumentNullException(nameof(_maskedInputTextControl), "Time text control cannot be null.");
            _maskedTextInputSize = _maskedTextInputPanel.FindControl("lblMaskedTextInputSize") as Label ?? throw new ArgumentNullException(nameof(_maskedTextInputSize), "Input size control cannot be null.");
            _maskedTextFormat = _maskedTextInputPanel.FindControl("lblMaskedTextFormat") as Label ?? throw new ArgumentNullException(nameof(_maskedTextFormat), "Masked text format label cannot be null.");
            _invalidValue = _maskedTextInputPanel.FindControl("lblFormatInvalidValue") as Label ?? throw new ArgumentNullException(nameof(_invalidValue), "Masked text invalid value label cannot be null.");
            _buttonNow = _maskedTextInputPanel.FindControl("BtnFormat1") as Button ?? throw new ArgumentNullException(nameof(_buttonNow), "BtnFormat1 cannot be null.");
        }

        private void SetValue(string value)
        {
            // Empty input clears the box and a valid time is written normalized; otherwise the raw
            // text is kept, and the invalid-value label is filled from its [Type] and [Value]
            // placeholders and shown. Focus moves to the box in every branch.
            if (string.IsNullOrWhiteSpace(value))
            {
                _maskedInputTextControl.Text = string.Empty;
            }
            else if (DateTime.TryParseExact(value, DATA_ENTRY_FORMAT,
                                            CultureInfo.InvariantCulture,
                                            DateTimeStyles.None,
                                            out var dt))
            {
                _maskedInputTextControl.Text = dt.ToString(DATA_ENTRY_FORMAT, CultureInfo.InvariantCulture);
            }
            else
            {
                _maskedInputTextControl.Text = value;
                _invalidValue.Text = _invalidValue.Text
                    .Replace("[Type]", Resources.CellEditorTimeType)
                    .Replace("[Value]", value);
                _invalidValue.Visible = true;
            }

            _maskedInputTextControl.Focus();
        }

        public string GetFormattedValueForOutputFile()
        {
            // The width comes from the field's MaxLength; the output file receives the result
            // wrapped in double quotes.
            var formattedValue = Value.FormatAsFixedWidth(_variable.MaxLength, false);
            return $"\"{formattedValue}\"";
        }

        private string FixValueFromLegacy(string initialValue)
        {
            if (string.IsNullOrWhiteSpace(initialValue))
                return initialValue;

            // Accepts forms like "1:05:09 pm" or "12:00:00A": one or two hour digits, optional
            // spaces, then a or p with an optional m, in any case.
            var m = Regex.Match(
                initialValue.Trim(),
                @"^(?<h>\d{1,2}):(?<m>\d{2}):(?<s>\d{2})\s*(?<ap>[ap])m?$",
                RegexOptions.IgnoreCase);

            if (!m.Success)
                return initialValue;     // not a legacy 12-hour form

            int hour = int.Parse(m.Groups["h"].Value, CultureInfo.InvariantCulture);
            string min = m.Groups["m"].Value;
            string sec = m.Groups["s"].Value;
            char ampm = char.ToLowerInvariant(m.Groups["ap"].Value[0]);

            // 12-hour → 24-hour conversion
            if (ampm == 'p' && hour < 12) hour += 12;      // 1-11 pm → 13-23
            else if (ampm == 'a' && hour == 12) hour = 0;  // 12 am  → 00

            // D2 pads the hour to two digits, so "9:15:00 am" gives "09:15:00", while "12:30:00
            // pm" keeps hour 12 because neither branch applies.
            return $"{hour:D2}:{min}:{sec}";
        }

        public bool Configure(string initialValue)
        {
            // Only DateTime and Text fields are handled, and only when their format info carries a
            // time format; false lets the caller choose another handler.
            if (_variable.Type != QWDataFieldTypes.DateTime &&
                _variable.Type != QWDataFieldTypes.Text)
            {
                return false;
            }

            var format = DataEntryExtensions.GetVariableFormatInfo(_variable);
            if (format == null || string.IsNullOrEmpty(format.TimeFormat))
            {
                return false;
            }

            // Saved before the legacy conversion, so the Value fallback returns what was passed
            // in, not the converted form.
            _initialValue = initialValue;
            initialValue = FixValueFromLegacy(initialValue);

            // initialize helpful UI fields
            _maskedTextInputPanel.Visible = true;
            // The mask is set before SetValue so that the text fills the digit slots.
            _maskedInputTextControl.Mask = DATA_ENTRY_MASK;
            SetValue(initialValue);
            // Shows the typed length including literals against MaxLength; the handler below
            // refreshes it on every text change.
            _maskedTextInputSize.Text = string.Format($"{_maskedInputTextControl.GetUserInputLengthWithLiterals()} of {_variable.MaxLength}");
            _maskedTextFormat.Text = $"( {DATA_ENTRY_FORMAT} )";
            _maskedInputTextControl.TextChanged += (s, e) =>
            {
                _maskedTextInputSize.Text = string.Format($"{_maskedInputTextControl.GetUserInputLengthWithLiterals()} of {_variable.MaxLength}");
            };

            // is this to be disabled due to protection?
            ReadOnly = _variable.Protected;

            // Runs after ReadOnly is set because it hides the Now button for protected fields.
            ConfigureHelperButtons();

            return true;
        }

        private void ConfigureHelperButtons()
        {
            if (ReadOnly)
            {
                _buttonNow.Visible = false;
                _buttonNow.Enabled = false;
                return;
            }

            _buttonNow.Visible = true;
            _buttonNow.Enabled = true;

            if (_helperButtonsConfigured)
                return;

            _buttonNow.Text = Resources.CellEditorTimeNow;
            _buttonNow.Visible = true;
            _buttonNow.Click += (s, e) =>
            {
                var now = DateTime.Now;
                // Goes through the Value setter, so the current local time is written only when
                // the field is not read-only.
                Value = now.ToString(DATA_ENTRY_FORMAT, CultureInfo.InvariantCulture);
            };

            _helperButtonsConfigured = true;
        }

        public string GetValidationError()
        {
            var message = string.Empty;

            // An untouched mask counts as no input and gives no error; otherwise the raw mask text
            // must parse as HH:mm:ss.
            if (!_maskedInputTextControl.HasUserInput())
                return message;

            if (!DateTime.TryParseExact(_maskedInputTextControl.Text, DATA_ENTRY_FORMAT,
                           CultureInfo.InvariantCulture,
                           DateTimeStyles.None, out _))
            {
                message = ResourceFormats.InvalidTimeFormat(DATA_ENTRY_FORMAT);
            }

            return message;
        }

        public void Unprotect()
        {
            // ReadOnly is only ever set from protection, so an unprotected field is never
            // read-only and there is nothing to toggle.
            if (!_variable.Protected)
                return;

            ReadOnly = false;
            ConfigureHelperButtons();
            _maskedInputTextControl.Focus();
        }

        public void ResetProtected()
        {
            if (!_variable.Protected)
                return;

            // Restores the read-only state and hides the Now button after an Unprotect.
            ReadOnly = true;
            ConfigureHelperButtons();
        }

        public IReadOnlyDictionary<int, string> GetUpdatedValues(QWRepositoryWrapper repository)
        {
            // One entry, keyed by the field's application variable number, holding the current
            // Value.
            return new Dictionary<int, string> { { _variable.ApplicationVariableNo, Value } };
        }
    }
}
