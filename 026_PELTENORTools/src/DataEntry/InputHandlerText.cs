/*
 * Edits a string-type field in one of two text boxes, chosen by the field's maximum length, and
 * keeps a 'count of max' label in step with the text. Configure picks the box, attaches its
 * handlers, and applies the initial value, length cap, casing and protection. Value reads the
 * small box while it is visible and the large one otherwise.
 */
using PELTENOR.LegacyCOM.Interop.QWRep60;
using PELTENOR.Shared;
using System;
using System.Windows.Forms;

namespace PELTENOR.Tools.DataEntry
{
	public class InputHandlerText : IInputHandler
	{
		private readonly QWDataFieldWrapper _variable;

		private readonly TextBox _inputTextControl;
		private readonly TextBox _inputLargeTextControl;
		private readonly Label _textInputSize;
		private readonly Panel _textInputPanel;

		public bool ReadOnly
		{
			get; private set;
		}

		public string Value
		{
			get
			{
				// In large mode the small box is never made visible, so its Visible flag decides
				// which box holds the answer.
				if (!_inputTextControl.Visible)
					return _inputLargeTextControl.Text;

				return _inputTextControl.Text;
			}
		}

		public InputHandlerText(QWDataFieldWrapper variable, Panel panelTextInput)
		{
			_variable = variable ?? throw new ArgumentNullException(nameof(variable), "Variable cannot be null.");
			_textInputPanel = panelTextInput ?? throw new ArgumentNullException(nameof(panelTextInput), "Text input panel cannot be null.");
			_inputTextControl = _textInputPanel.FindControl("inputText") as TextBox ?? throw new ArgumentNullException(nameof(_inputTextControl), "Small text control cannot be null.");
			_inputLargeTextControl = _textInputPanel.FindControl("inputLargeText") as TextBox ?? throw new ArgumentNullException(nameof(_inputLargeTextControl), "Large text control cannot be null.");
			_textInputSize = _textInputPanel.FindControl("lblTextInputSize") as Label ?? throw new ArgumentNullException(nameof(_textInputSize), "Input size control cannot be null.");
		}

		public bool Configure(string initialValue)
		{
			if (_variable.Type != QWDataFieldTypes.string_)
				return false;

			ReadOnly = _variable.Protected;

			TextBox inputControl;

			// A MaxLength under 40 uses the small box; 40 or more, e.g. 40 itself, uses the large
			// box.
			if (_variable.MaxLength < 40)
			{
				_inputTextControl.TextChanged += (s, e) =>
				{
					_textInputSize.Text = $"{_inputTextControl.TextLength} of {_variable.MaxLength}";
				};

				inputControl = _inputTextControl;
			}
			else
			{
				_inputLargeTextControl.TextChanged += (s, e) =>
				{
					// Line breaks can still arrive by paste, which the KeyPress check does not
					// see, so they are removed and the caret is put back, clamped to the shorter
					// text. Setting Text raises TextChanged again, but that pass finds no breaks
					// and only updates the counter.
					if (_inputLargeTextControl.Text.IndexOfAny(new char[] { '\r', '\n' }) >= 0)
					{
						int selectionStart = _inputLargeTextControl.SelectionStart;
						// Replace the text, removing all carriage return characters
						string newText = _inputLargeTextControl.Text.Replace("\r", string.Empty).Replace("\n", string.Empty);
						_inputLargeTextControl.Text = newText;

						// Ensure the selection start index is within the bounds of the new text
						_inputLargeTextControl.SelectionStart = Math.Min(selectionStart, _inputLargeTextControl.Text.Length);
					}

					_textInputSize.Text = $"{_inputLargeTextControl.TextLength} of {_variable.MaxLength}";
				};

				_inputLargeTextControl.KeyPress += (s, e) =>
				{
					// Check if the key pressed is a carriage return
					if (e.KeyChar == '\r')
					{
						// Marking the key handled stops the box from inserting a line break as the
						// user types.
						e.Handled = true;
					}
				};

				inputControl = _inputLargeTextControl;
			}

			inputControl.Visible = true;
			inputControl.Text = initialValue ?? string.Empty;
			inputControl.MaxLength = _variable.MaxLength;
			inputControl.CharacterCasing = _variable.UpperCase ? CharacterCasing.Upper : CharacterCasing.Normal;
			// A protected field is shown but disabled.
			inputControl.Enabled = !ReadOnly;
			// Set directly as well, because assigning Text raises TextChanged only when the text
			// actually changes.
			_textInputSize.Text = $"{inputControl.TextLength} of {_variable.MaxLength}";

			// Show the text input panel.
			_textInputPanel.Visible = true;
			return true;
		}

		public string GetValidationError()
		{
			return string.Empty;
		}
	}
}
