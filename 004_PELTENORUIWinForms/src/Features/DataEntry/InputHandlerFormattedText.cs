using PELTENOR.LegacyCOM.Interop.QWRep60;
using PELTENOR.Logging;
using PELTENOR.Shared;
using PELTENOR.UI.WinForms.Controls;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace PELTENOR.UI.WinForms.Features.DataEntry
{
    /// <summary>
    /// Handles input for variables that are to be formatted.
    /// </summary>
    /// <remarks>
    /// Implements Format field functionality by configuring masked input based on FormatFormat.
    /// </remarks>
    public class InputHandlerFormattedText(QWDataFieldWrapper variable, MaskedTextBox textControl) : IInputHandler
    {
        private readonly QWDataFieldWrapper _variable = variable ?? throw new ArgumentNullException(nameof(variable), "Variable cannot be null.");
        private readonly MaskedTextBox _maskedInputTextControl = textControl ?? throw new ArgumentNullException(nameof(textControl), "Text control cannot be null.");
        /// <summary>
        /// The masked box must sit directly in a Panel, because the parent is what gets shown and
        /// searched for the labels.
        /// </summary>
        private readonly Panel _maskedTextInputPanel = textControl.Parent as Panel ?? throw new ArgumentNullException(nameof(textControl.Parent), "Parent control cannot be null.");
        /// <summary>
        /// Unlike the other lookups, a missing size label is not caught here. It fails later, in
        /// Configure, when the label is updated.
        /// </summary>
        private readonly Label _maskedTextInputSize = textControl.Parent!.FindControl("lblMaskedTextInputSize") as Label;
        private readonly Label _maskedTextFormat = textControl.Parent!.FindControl("lblMaskedTextFormat") as Label ?? throw new ArgumentNullException(nameof(_maskedTextFormat), "Masked text format label cannot be null.");
        private bool _readOnly = false;

        /// <summary>
        /// Gets the control that should receive initial focus for the handler.
        /// </summary>
        public Control? InitialFocus => null;

        /// <summary>
        /// Gets whether the control is in read-only mode.
        /// </summary>
        public bool ReadOnly
        {
            get => _readOnly;
            private set
            {
                if (_readOnly == value)
                    return;

                _readOnly = value;
                _maskedInputTextControl.Enabled = !_readOnly;
            }
        }

        /// <summary>
        /// Gets the reason why the control is read-only.
        /// </summary>
        public string ReadOnlyReason => string.Empty;

        /// <summary>
        /// Gets or sets the input value.
        /// </summary>
        public string Value
        {
            // Value is read through an extension, so it need not equal the raw Text that includes
            // mask literals.
            get => _maskedInputTextControl.GetMaskedTextBoxValue();
            set
            {
                if (ReadOnly)
                    return;

                SetValue(value);
            }
        }

        private void SetValue(string? value)
        {
            _maskedInputTextControl.Text = value ?? string.Empty;
            _maskedInputTextControl.Focus();
        }

        /// <summary>
        /// Gets the formatted output value for the current input.
        /// </summary>
        public string GetFormattedValueForOutputFile()
        {
            return $"\"{Value.FormatAsFixedWidth(_variable.MaxLength, fillLeft: false)}\"";
        }

        /// <summary>
        /// Configures the control with the specified initial value.
        /// </summary>
        public bool Configure(string? initialValue)
        {
            if (_variable.Type != QWDataFieldTypes.Text)
                return false;

            var variableFormat = _variable.GetVariableFormatInfo();
            // Only character fields with a non-empty FormatFormat use this handler. That format
            // string is used directly as the MaskedTextBox mask.
            if (variableFormat is null || string.IsNullOrEmpty(variableFormat.FormatFormat))
                return false;

            _maskedTextInputPanel.Visible = true;

            // The mask is set before the initial value, so the value is fitted to the mask rather
            // than the mask being applied to text already entered.
            _maskedInputTextControl.Mask = variableFormat.FormatFormat;
            SetValue(initialValue);

            _maskedTextFormat.Text = $"( {variableFormat.FormatFormat} )";
            // The count includes literal characters, so it can be compared with MaxLength in the
            // same units as the stored text.
            _maskedTextInputSize.Text = $"{_maskedInputTextControl.GetUserInputLengthWithLiterals()} of {_variable.MaxLength}";
            _maskedInputTextControl.TextChanged += (s, e) =>
            {
                _maskedTextInputSize.Text = $"{_maskedInputTextControl.GetUserInputLengthWithLiterals()} of {_variable.MaxLength}";
            };

            ReadOnly = _variable.Protected;

            return true;
        }

        /// <summary>
        /// Gets the validation error message for the current input.
        /// </summary>
        public string GetValidationError()
        {
            var error = string.Empty;
            // An incomplete mask, including an empty one with required positions, returns a
            // description of the mask instead of an empty string.
            if (_maskedInputTextControl.MaskCompleted)
                return error;

            error = ResourceFormats.MaskedInputDescription(_maskedInputTextControl.Mask);
            return error;
        }

        /// <summary>
        /// Unprotects the control, allowing it to be edited.
        /// </summary>
        public void Unprotect()
        {
            if (!_variable.Protected)
                return;

            ReadOnly = false;
            _maskedInputTextControl.Focus();
        }

        /// <summary>
        /// Resets the protected state of the control.
        /// </summary>
        public void ResetProtected()
        {
            if (!_variable.Protected)
                return;

            ReadOnly = true;
        }

        /// <summary>
        /// Gets the updated values for the control.
        /// </summary>
        public IReadOnlyDictionary<int, string> GetUpdatedValues(QWRepositoryWrapper repository)
        {
            return new Dictionary<int, string> { { _variable.ApplicationVariableNo, Value } };
        }
    }
}
