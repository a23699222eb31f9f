using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using PELTENOR.LegacyCOM.Interop.QWRep60;
using QW.Logging;

namespace PELTENOR.Tools.DataEntry;

/// <summary>
/// Handles input for file name type variables.
/// </summary>
public class InputHandlerFileName : IInputHandler
{
    private static readonly QWLogger _logger = new(typeof(InputHandlerFileName));

    private readonly QWDataFieldWrapper _variable; // Wrapper for the variable being handled
    private readonly TextBox _inputTextControl; // TextBox for file name input
    private readonly Label _textInputSize; // Label to show input size
    private readonly Panel _textInputPanel; // Panel containing text box and size label
    private readonly Button _buttonFileName; // Button for finding file
    private readonly Button _openFile; // Button for opening file

    /// <summary>
    /// Indicates if the input is read-only.
    /// </summary>
    public bool ReadOnly { get; private set; }

    /// <summary>
    /// Gets the current file path value.
    /// </summary>
    public string Value => _inputTextControl.Text;

    /// <summary>
    /// Initializes a new instance of the <see cref="InputHandlerFileName"/> class.
    /// </summary>
    /// <param name="variable">The variable to handle input for.</param>
    /// <param name="panelFileNameInput">The panel for file name input.</param>
    public InputHandlerFileName(QWDataFieldWrapper variable, Panel panelFileNameInput)
    {
        _variable = variable ?? throw new ArgumentNullException(nameof(variable), "Variable cannot be null.");
        _textInputPanel = panelFileNameInput ?? throw new ArgumentNullException(nameof(panelFileNameInput), "Text input panel cannot be null.");
        _inputTextControl = _textInputPanel.FindControl("inputTextFileName") as TextBox ?? throw new ArgumentNullException(nameof(_inputTextControl), "Input text control cannot be null.");
        _textInputSize = _textInputPanel.FindControl("lblFileNameInputSize") as Label ?? throw new ArgumentNullException(nameof(_textInputSize), "Input text control cannot be null.");
        _buttonFileName = _textInputPanel.FindControl("BtnFileChooser") as Button ?? throw new ArgumentNullException(nameof(_buttonFileName), "Button for file name input cannot be null.");
        _openFile = _textInputPanel.FindControl("BtnOpenFile") as Button ?? throw new ArgumentNullException(nameof(_openFile), "Button for opening file cannot be null.");
    }

    /// <summary>
    /// Configures the input handler with the specified initial value.
    /// </summary>
    /// <param name="initialValue">The initial value to configure.</param>
    public bool Configure(string initialValue)
    {
        // Check if the variable type is character
        if (_variable.Type != QWDataFieldTypes.qwdfChar)
            return false;

        // Check if the file name format is defined
        QWDataFieldFormats format = _variable.GetVariableFormatInfo();
        if (format is null || string.IsNullOrEmpty(format.FileNameFormat))
        {
            return false;
        }

        ReadOnly = _variable.Protected;

        // Setup file name input panel
        _inputTextControl.MaxLength = _variable.MaxLength;
        _inputTextControl.Text = initialValue ?? string.Empty;
        _inputTextControl.Enabled = !ReadOnly;
        _buttonFileName.Enabled = !ReadOnly;

        // Shows used length against the variable's maximum, which is also the text box limit.
        _textInputSize.Text = $"{_inputTextControl.TextLength} of {_variable.MaxLength}";
        _textInputPanel.Visible = true;

        _inputTextControl.TextChanged += (s, e) =>
        {
            _textInputSize.Text = $"{_inputTextControl.TextLength} of {_variable.MaxLength}";
        };

        // Handle file chooser button click
        _buttonFileName.Click += (s, e) =>
        {
            // The extension list is read again on each click, rather than kept from Configure.
            string format = _variable.GetVariableFormatInfo().FileNameFormat;
            string filter = "All files (*.*)|*.*";

            if (!string.IsNullOrEmpty(format))
            {
                // A list such as "pdf,txt" gives the filter "Supported Files (*.pdf,
                // *.txt)|*.pdf;*.txt". Spaces after commas are kept.
                string[] filters = format.Split(',');
                string filterFormat = string.Join(", ", filters.Select(ext => "*." + ext));
                string filterValue = string.Join(";", filters.Select(ext => "*." + ext));

                filter = $"Supported Files ({filterFormat})|{filterValue}";
            }

            using OpenFileDialog openFileDialog = new();
            // When the current path has a directory, the dialog opens there with that file
            // preselected; otherwise it starts in the user's Documents folder.
            string directoryName = Path.GetDirectoryName(_inputTextControl.Text);
            string fileName = string.Empty;

            if (!string.IsNullOrEmpty(directoryName))
            {
                fileName = Path.GetFileName(_inputTextControl.Text);
            }
            else
            {
                directoryName = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            }

            openFileDialog.Title = "Select a file";
            openFileDialog.InitialDirectory = directoryName;
            openFileDialog.Filter = filter;
            openFileDialog.FileName = fileName;

            if (openFileDialog.ShowDialog() == DialogResult.OK)
            {
                _inputTextControl.Text = openFileDialog.FileName;
            }

        };

        // Handle open file button click
        _openFile.Click += (s, e) =>
        {
            // Opening works even when the field is read-only, since only the browse button and
            // text box are disabled.
            if (File.Exists(_inputTextControl.Text))
            {
                try
                {
                    // Attempt to open the file with its associated application
                    System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo(_inputTextControl.Text) { UseShellExecute = true });
                }
                catch (Exception ex)
                {
                    // Launch failures are logged and reported to the user rather than passed
                    // upward.
                    _logger.LogError(ex, "[{name}] Error opening file '{fileName}': {error}", nameof(_openFile.Click), _inputTextControl.Text, ex.Message);
                    MessageBox.Show($"Error opening file: {ex.Message}", "Error",
                                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            else
            {
                MessageBox.Show("The specified file does not exist.", "File Not Found",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        };

        return true;
    }

    public string GetValidationError()
    {
        return string.Empty;
    }
}
