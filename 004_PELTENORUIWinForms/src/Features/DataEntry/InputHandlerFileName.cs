using PELTENOR.LegacyCOM.Interop.QWRep60;
using PELTENOR.Logging;
using PELTENOR.Shared;
using PELTENOR.UI.WinForms.Controls;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace PELTENOR.UI.WinForms.Features.DataEntry
{
    /// <summary>
    /// Handles input for variables that are formatted as file names.
    /// </summary>
    /// <remarks>
    /// Loads the FileNameFormat support field (e.g., Excel.*,Word.*) and constrains the file-open dialog accordingly.
    /// </remarks>
    public class InputHandlerFileName(QWDataFieldWrapper variable, Panel panelFileNameInput) : IInputHandler
    {
        /// <summary>
        /// Every handler relies on the variable's Type, Protected and MaxLength, so a null variable
        /// is rejected at construction rather than on first use.
        /// </summary>
        private readonly QWDataFieldWrapper _variable = variable ?? throw new ArgumentNullException(nameof(variable), "Variable cannot be null.");
        private readonly Panel _textInputPanel = panelFileNameInput ?? throw new ArgumentNullException(nameof(panelFileNameInput), "Text input panel cannot be null.");
        /// <summary>
        /// The named child controls must exist on the panel passed in; a missing or differently
        /// typed control fails here, before Configure runs.
        /// </summary>
        private readonly TextBox _inputTextControl = panelFileNameInput.FindControl("inputTextFileName") as TextBox ?? throw new ArgumentNullException(nameof(_inputTextControl), "Input text control cannot be null.");
        private readonly Label _textInputSize = panelFileNameInput.FindControl("lblFileNameInputSize") as Label ?? throw new ArgumentNullException(nameof(_textInputSize), "Input text control cannot be null.");
        private readonly Button _buttonFileName = panelFileNameInput.FindControl("BtnFileChooser") as Button ?? throw new ArgumentNullException(nameof(_buttonFileName), "Button for file name input cannot be null.");
        private readonly Button _openFile = panelFileNameInput.FindControl("BtnOpenFile") as Button ?? throw new ArgumentNullException(nameof(_openFile), "Button for opening file cannot be null.");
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
            // Setting the same state twice is a no-op. The open-file button is left enabled, so a
            // protected file name can still be opened but not changed.
            private set
            {
                if (_readOnly == value)
                    return;

                _readOnly = value;
                _inputTextControl.Enabled = !_readOnly;
                _buttonFileName.Enabled = !_readOnly;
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
            get => _inputTextControl.Text;
            set
            {
                // While read-only, assignments from outside are silently ignored; Configure and
                // the dialog write to the text box directly, so they are not blocked.
                if (ReadOnly)
                    return;

                SetValue(value);
            }
        }

        private void SetValue(string? value)
        {
            // A null value becomes an empty string, so Text is never null.
            _inputTextControl.Text = value ?? string.Empty;
            _inputTextControl.Focus();
        }

        /// <summary>
        /// Gets the formatted output value for the current input.
        /// </summary>
        public string GetFormattedValueForOutputFile()
        {
            // The value is padded or cut to MaxLength and then quoted. For example, a MaxLength of
            // 8 and "a.xls" give "a.xls   " inside quotes.
            return $"\"{Value.FormatAsFixedWidth(_variable.MaxLength, fillLeft: false)}\"";
        }

        /// <summary>
        /// Configures the control with the specified initial value.
        /// </summary>
        public bool Configure(string? initialValue)
        {
            // Returning false tells the caller this handler does not apply, and no control is
            // shown or wired.
            if (_variable.Type != QWDataFieldTypes.Text)
                return false;

            var variableFormat = _variable.GetVariableFormatInfo();
            // Only character fields with a non-empty FileNameFormat use this handler. Otherwise
            // the panel stays hidden.
            if (variableFormat is null || string.IsNullOrEmpty(variableFormat.FileNameFormat))
                return false;

            _textInputPanel.Visible = true;

            // The text box length limit matches the field length, so typed text can never exceed
            // what the output file reserves.
            _inputTextControl.MaxLength = _variable.MaxLength;
            SetValue(initialValue);

            // The counter is set once now, because TextChanged only fires on later edits. For
            // example, 12 characters in a 40-wide field shows "12 of 40".
            _textInputSize.Text = $"{_inputTextControl.TextLength} of {_variable.MaxLength}";
            // Handlers are attached on every call, so Configure is expected to run once per
            // handler instance.
            _inputTextControl.TextChanged += (s, e) =>
            {
                _textInputSize.Text = $"{_inputTextControl.TextLength} of {_variable.MaxLength}";
            };

            _buttonFileName.Click += (s, e) =>
            {
                // The format is read again at click time; a missing format falls back to the
                // all-files filter.
                string fileNameFormat = _variable.GetVariableFormatInfo().FileNameFormat ?? string.Empty;
                var filter = Resources.CellEditorFileFormatAllFiles;

                if (!string.IsNullOrEmpty(fileNameFormat))
                {
                    // Each comma-separated entry becomes a pattern. For example, "xls,xlsx" gives
                    // "*.xls, *.xlsx" for display and "*.xls;*.xlsx" for matching. Entries are not
                    // trimmed, so a space after a comma stays inside the pattern.
                    var formats = fileNameFormat.Split([',']);
                    var filterPart = string.Join(", ", formats.Select(ext => $"*.{ext}"));
                    var patternPart = string.Join(";", formats.Select(ext => $"*.{ext}"));
                    filter = ResourceFormats.SupportedFiles(filterPart, patternPart);
                }

                using OpenFileDialog dialog = new();
                var dialogInitialDirectory = PathUtils.GetDirectoryNameSafe(_inputTextControl.Text);
                var dialogFileName = string.Empty;

                // The current file name is preselected only when the typed text has a directory
                // part. Otherwise the dialog opens in the user's Documents folder with no name
                // filled in.
                if (!string.IsNullOrEmpty(dialogInitialDirectory))
                {
                    dialogFileName = Path.GetFileName(_inputTextControl.Text);
                }
                else
                {
                    dialogInitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                }

                dialog.Title = Resources.CellEditorFileFormatDialogTitle;
                dialog.InitialDirectory = dialogInitialDirectory;
                dialog.Filter = filter;
                dialog.FileName = dialogFileName;
                if (dialog.ShowDialog() == DialogResult.OK && dialog.FileName.Length <= _inputTextControl.MaxLength)
                {
                    // A chosen path longer than MaxLength is refused and the old value kept, as
                    // typing refuses characters past MaxLength, so a stored path is never cut.
                    _inputTextControl.Text = dialog.FileName;
                }
            };

            _openFile.Click += (s, e) =>
            {
                // The path is checked before the shell is asked to open it. This gives a clear
                // not-found warning instead of an exception.
                if (File.Exists(_inputTextControl.Text))
                {
                    try
                    {
                        // The file opens with the default application for its type. Any failure,
                        // such as no associated application, is logged and shown to the user
                        // rather than thrown.
                        Process.Start(new ProcessStartInfo(_inputTextControl.Text) { UseShellExecute = true });
                    }
                    catch (Exception ex)
                    {
                        _logger.LogError(ex, "[{name}] Error opening file '{fileName}': {error}", nameof(_openFile.Click), _inputTextControl.Text, ex.Message);
                        MessageBox.Show(ResourceFormats.UnexpectedErrorOccured(ex.Message), Resources.ErrorTitleCellEditorOpenFile, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
                else
                {
                    MessageBox.Show(ResourceFormats.FileDoesNotExist(_inputTextControl.Text), Resources.CellEditorTitleFileNotFound, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            };

            // Protection is applied last, after all the wiring, so the setter's enable/disable
            // state is what remains.
            ReadOnly = _variable.Protected;

            return true;
        }

        /// <summary>
        /// Gets the validation error message for the current input.
        /// </summary>
        public string GetValidationError()
        {
            return string.Empty;
        }

        /// <summary>
        /// Unprotects the control, allowing it to be edited.
        /// </summary>
        public void Unprotect()
        {
            // Only protected fields can be toggled. For unprotected ones, Unprotect and
            // ResetProtected do nothing.
            if (!_variable.Protected)
                return;

            ReadOnly = false;
            _inputTextControl.Focus();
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

        private static readonly QWLogger _logger = new(typeof(InputHandlerFileName));
    }
}
