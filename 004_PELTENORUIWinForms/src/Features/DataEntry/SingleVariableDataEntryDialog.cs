/*
 * Edits the value of one repository variable in a modal dialog. On Load, ConfigureDialog completes
 * the config, resolves the variable from its 1-based index and reads its starting value from the
 * current record. It then offers that value to an ordered list of input handlers, and the first
 * one that accepts it becomes _activeInputHandler, which every later read, write and validation
 * goes through. The meta panels (protected, read-only, input-file and previous-value buttons,
 * calculation or range text) are then shown from the variable's settings. On Save, the value is
 * checked and, unless the view is summarized, written back to the current application record after
 * a check for concurrent changes; the outcome reaches the caller through Result.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using Lorvilor.QualityWindow.Security;
using PELTENOR.Core;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.LegacyCOM.Interop.QWAccess60;
using PELTENOR.LegacyCOM.Interop.QWCOMSrv60;
using PELTENOR.LegacyCOM.Interop.QWRep60;
using QW.Logging;

namespace PELTENOR.UI.WinForms.Features.DataEntry
{
    public partial class SingleVariableDataEntryDialog : Form
    {
        /// <summary>
        /// Config that later steps fill in place when fields are missing: VariableIndex, Title,
        /// InitialValue and ApplicationInitialValue.
        /// </summary>
        private readonly SingleVariableDataEntryDialogConfig _config;
        /// <summary>
        /// Candidate handlers in priority order; InitializeInputHandlers clears and rebuilds this
        /// list each time the variable is configured.
        /// </summary>
        private readonly List<IInputHandler> _inputHandlers = new List<IInputHandler>();
        /// <summary>
        /// Handler chosen by ConfigureInputHandler. It stays null until then, and the button and
        /// menu handlers below use it without a null check.
        /// </summary>
        private IInputHandler _activeInputHandler;
        /// <summary>
        /// The variable being edited, resolved once by EnsureVariableIsSet; the null check there
        /// keeps the first resolution.
        /// </summary>
        private QWDataFieldWrapper _variable;
        /// <summary>
        /// Snapshot of the application record's values taken before editing and passed to
        /// SaveChanges with the new values. It is loaded only for updatable views and only once,
        /// because the null check keeps the first snapshot.
        /// </summary>
        private IReadOnlyDictionary<int, string> _originalValues;
        /// <summary>
        /// True while an admin override of a protected variable is in effect;
        /// BtnOverrideProtected_Click flips it between the two states.
        /// </summary>
        private bool _isProtectedOverrideActive;
        /// <summary>
        /// User who authenticated the override, sent as AdminOverrideUserName in the save
        /// transaction; ProtectVariable clears it again.
        /// </summary>
        private string _overrideProtectedUserName;

        /// <summary>
        /// Only stores the config and builds the controls. All checks and setup wait until the Load
        /// event, so configuration errors surface there and close the dialog instead of failing
        /// construction.
        /// </summary>
        public SingleVariableDataEntryDialog(SingleVariableDataEntryDialogConfig config)
        {
            _config = new SingleVariableDataEntryDialogConfig(config);
            InitializeComponent();
        }

        /// <summary>
        /// Read by the caller after the dialog closes: the saved value, the read-only flag, the
        /// cancel flag and any error message.
        /// </summary>
        public SingleVariableDataEntryDialogResult Result { get; private set; } = new SingleVariableDataEntryDialogResult();

        /// <summary>
        /// The order is significant: ConfigureInputHandler stops at the first handler whose
        /// Configure returns true, so for a variable that several handlers could take, the earlier
        /// one wins. The time and date handlers share panelMaskedTextInput, while the
        /// formatted-text handler is given only the masked text box.
        /// </summary>
        private void InitializeInputHandlers()
        {
            _inputHandlers.Clear();
            _inputHandlers.Add(new InputHanlderTime(_variable, panelMaskedTextInput));
            _inputHandlers.Add(new InputHandlerDate(_variable, panelMaskedTextInput));
            _inputHandlers.Add(new InputHandlerCheckBox(_variable, panelCheckBoxInput));
            _inputHandlers.Add(new InputHandlerFormattedText(_variable, inputMaskedText));
            _inputHandlers.Add(new InputHandlerFileName(_variable, panelFileNameInput));
            // Besides its panel, the popup handler receives the repository file name and the
            // wrapper's current ShowPopupKey setting.
            _inputHandlers.Add(new InputHandlerPopup(_variable, _config.RepositoryWrapper.FileName, panelPopupInput, _config.RepositoryWrapper.ShowPopupKey));
            _inputHandlers.Add(new InputHandlerNumeric(_variable, panelNumericInput, panelVarInfo));
            _inputHandlers.Add(new InputHandlerAverage(_variable, panelAverageInput, panelVarInfo));
            _inputHandlers.Add(new InputHandlerText(_variable, panelTextInput));
        }

        /// <summary>
        /// The order of steps is required: the config must be complete before the variable can be
        /// resolved, and the variable's numbers are needed to pick the initial values out of the
        /// record.
        /// </summary>
        private void ConfigureDialog()
        {
            _Logger.LogInfo("[{name}], Configuring dialog", nameof(ConfigureDialog));

            EnsureConfigValuesAreSet();
            EnsureVariableIsSet();
            EnsureInitialValueIsSet();
            // Uses the configured title when there is one, and otherwise the repository title.
            Text = string.IsNullOrEmpty(_config.Title) ? _config.RepositoryWrapper.Title : _config.Title;
            ConfigureVariable();
        }

        /// <summary>
        /// Throws ArgumentException when the config or repository is missing. A VariableIndex below
        /// 1 means "use the repository's current variable": for example, index 0 with
        /// CurrentVariableNo 4 becomes 4, while a current number that is also below 1 throws.
        /// </summary>
        private void EnsureConfigValuesAreSet()
        {
            if (_config == null) { throw new ArgumentException("Missing configuration", nameof(_config)); }
            if (_config.RepositoryWrapper == null) { throw new ArgumentException("Missing repository", nameof(_config.RepositoryWrapper)); }
            if (_config.VariableIndex < 1)
            {
                _config.VariableIndex = _config.RepositoryWrapper.CurrentVariableNo;
                if (_config.VariableIndex < 1) { throw new ArgumentException("Invalid variable index", nameof(_config.VariableIndex)); }
            }

            // A blank or whitespace-only title is replaced by the repository title.
            if (string.IsNullOrWhiteSpace(_config.Title))
            {
                _config.Title = _config.RepositoryWrapper.Title;
            }

            // The original values are only needed for write-back, so summarized views skip loading
            // them.
            if (_originalValues == null && IsCurrentViewUpdatable())
            {
                _originalValues = _config.RepositoryWrapper.GetApplicationRecordValues();
            }
        }

        /// <summary>
        /// Any non-null InitialValue, an empty one included, counts as supplied by the caller and
        /// skips the read; ApplicationInitialValue is then left as given.
        /// </summary>
        private void EnsureInitialValueIsSet()
        {
            if (_config.InitialValue != null) { return; }

            // ShowPopupKey is a setting on the repository wrapper that outlives this method, so it
            // is saved here and restored in finally even if GetRecord or GetApplicationValue
            // throws.
            bool _originalShowPopupKey = _config.RepositoryWrapper.ShowPopupKey;
            try
            {
                _config.RepositoryWrapper.ShowPopupKey = true;
                IReadOnlyDictionary<int, string> record = _config.RepositoryWrapper.GetRecord();
                // The record is keyed by variable number; a variable absent from the record starts
                // with an empty string.
                _config.InitialValue = record.TryGetValue(_variable.VariableNo, out string initialVariableValue) ? initialVariableValue : string.Empty;
                // Kept apart from InitialValue because TryUpdateCurrentRecord compares the stored
                // application value against this one to detect edits made by someone else.
                _config.ApplicationInitialValue = _config.RepositoryWrapper.GetApplicationValue(_variable.ApplicationVariableNo);
            }
            finally
            {
                _config.RepositoryWrapper.ShowPopupKey = _originalShowPopupKey;
            }
        }

        /// <summary>
        /// The index is 1-based: VariableIndex 3 selects repositoryVariables[2]. An index past the
        /// array length throws, and indexes below 1 were already rejected by
        /// EnsureConfigValuesAreSet.
        /// </summary>
        private void EnsureVariableIsSet()
        {
            if (_variable != null) { return; }

            QWDataFieldWrapper[] repositoryVariables = _config.RepositoryWrapper.GetRepositoryVariables();
            if (_config.VariableIndex > repositoryVariables.Length)
            { throw new ArgumentException($"Invalid variable index '{_config.VariableIndex}'", nameof(_config.VariableIndex)); }

            _variable = repositoryVariables[_config.VariableIndex - 1];
        }

        /// <summary>
        /// A caller-supplied name is used as it stands. Otherwise the header is built from the
        /// index and the name with underscores turned into spaces, e.g. index 3 and "Part_Width"
        /// give "V3 - Part Width".
        /// </summary>
        private string GetVariableNameHeader()
        {
            if (!string.IsNullOrEmpty(_config.VariableName))
            {
                return _config.VariableName;
            }

            return $"V{_config.VariableIndex} - {_variable.Name.Replace("_", " ")}";
        }

        /// <summary>
        /// Problems are reported through Result.ErrorMessage rather than thrown; the Load handler
        /// checks Result.HasError afterwards and closes the dialog.
        /// </summary>
        private void ConfigureVariable()
        {
            _Logger.LogInfo("[{name}], Configuring variable", nameof(ConfigureVariable));

            if (_config == null)
            {
                _Logger.LogError("[{name}], Configuration is null.", nameof(ConfigureVariable));
                Result.ErrorMessage = "Missing configuration";
                return;
            }

            // Start with every input and meta panel hidden; the chosen handler and
            // ConfigureMetaPanels make visible only what applies.
            HideAllInputPanels();
            lblVariableName.Text = GetVariableNameHeader();
            // Help is offered only when the variable names a help file.
            BtnHelp.Visible = !string.IsNullOrEmpty(_variable.HelpFile);
            InitializeInputHandlers();

            // False means no handler accepted the variable, so there is nothing to edit with.
            if (!ConfigureInputHandler())
            {
                _Logger.LogError("[{name}], Unsupported variable type '{variableType}' or missing configuration.", nameof(ConfigureVariable), _variable.Type);
                Result.ErrorMessage = $"Unsupported variable type '{_variable.Type}' or missing configuration.";
                return;
            }

            // Runs only after a handler was found, because every meta panel reads
            // _activeInputHandler.
            ConfigureMetaPanels();
        }

        /// <summary>
        /// Shows the protected banner only for protected variables. A handler that is read-only
        /// with a stated reason is shown through panelReadOnly instead. The override button appears
        /// only when the security options allow admin overrides.
        /// </summary>
        private void ConfigureProtectedFieldPanel()
        {
            if (!_variable.Protected) { return; }
            if (_activeInputHandler.ReadOnly && !string.IsNullOrWhiteSpace(_activeInputHandler.ReadOnlyReason)) { return; }

            SecurityOptions options = SecurityOptions.Create();

            panelProtectedField.Visible = true;
            BtnOverrideProtected.Visible = options.AllowAdminOverrideProtectedFields;
        }

        private void ConfigureReadOnlyFieldPanel()
        {
            // A stated read-only reason always gets the read-only panel, even for protected
            // variables.
            if (_activeInputHandler.ReadOnly && !string.IsNullOrWhiteSpace(_activeInputHandler.ReadOnlyReason))
            {
                panelReadOnly.Visible = true;
            }
            else
            {
                // Without a reason, the panel is shown for read-only variables that are not
                // protected; protected ones already show the protected banner.
                panelReadOnly.Visible = _activeInputHandler.ReadOnly && !_variable.Protected;
            }

            // The label's text holds a {VariableType} placeholder, which is replaced with the
            // variable's type name.
            labelVariableCannotBeEdited.Text = labelVariableCannotBeEdited.Text.Replace("{VariableType}", _variable.Type.ToString());

            if (!string.IsNullOrWhiteSpace(_activeInputHandler.ReadOnlyReason))
            {
                labelVariableCannotBeEdited.Text += Environment.NewLine + _activeInputHandler.ReadOnlyReason;
            }
        }

        /// <summary>
        /// Applies only to variables with an input file. A name that QWCOMSrvClassWrapper.IsIOFile
        /// accepts is treated as available without checking the disk, while any other name must
        /// exist as a file. The button is disabled when the handler is read-only or the file is
        /// missing, and its label switches to the "invalid" text in the missing case.
        /// </summary>
        private void ConfigureReadFromIOButton()
        {
            if (string.IsNullOrWhiteSpace(_variable.InputFile)) { return; }

            panelMeta.Visible = true;
            BtnReadInput.Visible = true;
            bool inputFileExists = !QWCOMSrvClassWrapper.IsIOFile(_variable.InputFile) || File.Exists(_variable.InputFile);
            toolTip.SetToolTip(BtnReadInput, ResourceFormats.ReadFromInputFileToolTip(_variable.InputFile));
            BtnReadInput.Enabled = !_activeInputHandler.ReadOnly && inputFileExists;
            BtnReadInput.Text = inputFileExists ? Resources.CellEditorReadInputLabel : Resources.CellEditorReadInputLabelWhenInvalid;
        }

        /// <summary>
        /// Starts from hidden and disabled so that re-running after an override toggle hides the
        /// button again when the handler has become read-only.
        /// </summary>
        private void ConfigureFillFromPreviousButton()
        {
            BtnFillFromPrevious.Visible = false;
            BtnFillFromPrevious.Enabled = false;

            if (_activeInputHandler.ReadOnly) { return; }
            if (!CanUseAllowPreviousValue()) { return; }

            panelMeta.Visible = true;
            BtnFillFromPrevious.Visible = true;
            // There is no previous record on the first one, so the button stays visible but
            // disabled, and the tooltip explains why.
            BtnFillFromPrevious.Enabled = _config.RepositoryWrapper.CurrentRecordPosition > 1;
            toolTip.SetToolTip(BtnFillFromPrevious, BtnFillFromPrevious.Enabled ? Resources.CellEditorReadPreviousValue : Resources.CellEditorReadPreviousValueFirstRecord);
        }

        /// <summary>
        /// The global security setting must allow previous values. A named current user whose own
        /// flag is off is refused, while a blank user name or a user that is not found falls back
        /// to the global setting.
        /// </summary>
        private bool CanUseAllowPreviousValue()
        {
            SecurityProvider securityProvider = new SecurityProvider();
            if (!securityProvider.AllowPreviousValue) { return false; }

            if (!string.IsNullOrWhiteSpace(_config.RepositoryWrapper.CurrentUserName))
            {
                ISecurityUser user = securityProvider.GetUserByName(_config.RepositoryWrapper.CurrentUserName);
                if (user != null && !user.AllowPreviousValue) { return false; }
            }

            return true;
        }

        /// <summary>
        /// Runs at setup and again after each protected-override toggle. A hidden button's column
        /// is given zero width so it takes no space in the layout.
        /// </summary>
        private void ConfigureInputOutputButtons()
        {
            ConfigureReadFromIOButton();
            ConfigureFillFromPreviousButton();

            if (!panelMeta.Visible) { return; }

            TlpReadFromButtons.SuspendLayout();
            try
            {
                // Layout is suspended while both widths change so the table lays out once, in
                // ResumeLayout.
                TlpReadFromButtons.ColumnStyles[0].Width = BtnReadInput.Visible ? 50f : 0f;
                TlpReadFromButtons.ColumnStyles[1].Width = BtnFillFromPrevious.Visible ? 50f : 0f;
            }
            finally
            {
                TlpReadFromButtons.ResumeLayout();
            }
        }

        /// <summary>
        /// Only calculated variables with a formula show the formula text, in the read-only
        /// extra-info box under the numeric input.
        /// </summary>
        private void ConfigureCalculationLabel()
        {
            if (string.IsNullOrWhiteSpace(_variable.Calculation) || _variable.Type != QWDataFieldTypes.Calculated) { return; }

            inputNumericExtraInfo.Visible = true;
            inputNumericExtraInfo.Text = _variable.Calculation;
        }

        /// <summary>
        /// For range variables, names the application variable the range is taken from, 1-based:
        /// RangeApplicationVariableNo 2 reads rawApplicationVariables[1] and shows "V2 - name". A
        /// number past the end of the list shows "N/A" instead.
        /// </summary>
        private void ConfigureRangeLabel()
        {
            if (_variable.Type != QWDataFieldTypes.Range || _variable.RangeApplicationVariableNo <= 0) { return; }

            QWDataFieldWrapper[] rawApplicationVariables = _config.RepositoryWrapper.GetRawApplicationVariables();
            if (_variable.RangeApplicationVariableNo <= rawApplicationVariables.Length)
            {
                QWDataFieldWrapper rangeApplicationVariable = rawApplicationVariables[_variable.RangeApplicationVariableNo - 1];
                string rangeSourceName = $"V{_variable.RangeApplicationVariableNo} - {rangeApplicationVariable.Name}";
                inputNumericExtraInfo.Text = ResourceFormats.RangeForVariable(rangeSourceName);
            }
            else
            {
                inputNumericExtraInfo.Text = ResourceFormats.RangeForVariable("N/A");
            }

            inputNumericExtraInfo.Visible = true;
        }

        /// <summary>
        /// Resets every meta control before the individual steps show what applies. The calculation
        /// and range steps both write inputNumericExtraInfo, but each requires a different variable
        /// type, so at most one of them takes effect.
        /// </summary>
        private void ConfigureMetaPanels()
        {
            BtnReadInput.Visible = false;
            inputNumericExtraInfo.Visible = false;
            panelProtectedField.Visible = false;
            panelReadOnly.Visible = false;
            panelMeta.Visible = false;

            ConfigureProtectedFieldPanel();
            ConfigureReadOnlyFieldPanel();
            ConfigureInputOutputButtons();
            ConfigureCalculationLabel();
            ConfigureRangeLabel();
        }

        /// <summary>
        /// Each handler's Configure receives the initial value and returns whether it takes the
        /// variable. The first true result wins and ends the loop, so later handlers are not
        /// configured here.
        /// </summary>
        private bool ConfigureInputHandler()
        {
            _Logger.LogInfo("[{name}], Configuring input handler for variable '{variableName}'", nameof(ConfigureInputHandler), _variable.Name);

            bool foundHandler = false;
            foreach (IInputHandler inputHandler in _inputHandlers)
            {
                foundHandler = inputHandler.Configure(_config.InitialValue);
                if (foundHandler)
                {
                    _Logger.LogDebug("[{name}], Found input handler for variable '{variableName}' '{handlerType}'", nameof(ConfigureInputHandler), _variable.Name, inputHandler.GetType().ToString());
                    _activeInputHandler = inputHandler;
                    ConfigureSavePanel();
                    break;
                }
            }

            return foundHandler;
        }

        /// <summary>
        /// A read-only handler hides Save and turns Cancel into Close. This is re-run after
        /// override toggles, since unprotecting can change ReadOnly.
        /// </summary>
        private void ConfigureSavePanel()
        {
            panelButtonSave.Visible = !_activeInputHandler.ReadOnly;
            BtnCancel.Text = panelButtonSave.Visible ? Resources.CellEditorCancel : Resources.CellEditorClose;
        }

        private void HideAllInputPanels()
        {
            panelCheckBoxInput.Visible = false;
            panelTextInput.Visible = false;
            panelNumericInput.Visible = false;
            panelPopupInput.Visible = false;
            panelMaskedTextInput.Visible = false;
            panelFileNameInput.Visible = false;
            panelVarInfo.Visible = false;
            panelMeta.Visible = false;
            panelReadOnly.Visible = false;
            panelProtectedField.Visible = false;
        }

        /// <summary>
        /// Recomputes Cancelled from the close reason and DialogResult, replacing what the button
        /// handlers set: an OK result never counts as cancelled, and neither does a close for a
        /// reason other than UserClosing.
        /// </summary>
        private void SingleVariableDataEntryDialog_FormClosed(object sender, FormClosedEventArgs e)
        {
            Result.Cancelled = e.CloseReason == CloseReason.UserClosing &&
                               DialogResult != DialogResult.OK;
        }

        /// <summary>
        /// Configuration errors arrive in two ways: through Result.HasError, which is also shown in
        /// a message box, or as an exception, which is only logged and stored in Result. Both paths
        /// close the dialog with Cancel.
        /// </summary>
        private void SingleVariableDataEntryDialog_Load(object sender, EventArgs e)
        {
            try
            {
                ConfigureDialog();
                if (Result.HasError)
                {
                    _Logger.LogError("[{name}], Error configuring dialog: {error}", nameof(SingleVariableDataEntryDialog_Load), Result.ErrorMessage);
                    MessageBox.Show(Result.ErrorMessage, Resources.ErrorTitleCellEditorConfiguration, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    DialogResult = DialogResult.Cancel;
                    Close();
                }
            }
            catch (Exception ex)
            {
                _Logger.LogError(ex, "[{name}], Unexpected error occurred. '{error}'", nameof(SingleVariableDataEntryDialog_Load), ex.Message);
                Result.ErrorMessage = ResourceFormats.UnexpectedErrorOccured(ex.Message);
                DialogResult = DialogResult.Cancel;
                Close();
            }
        }

        /// <summary>
        /// The help file is launched through the LaunchFile extension; any failure is logged and
        /// shown, and the dialog stays open.
        /// </summary>
        private void BtnHelp_Click(object sender, EventArgs e)
        {
            try
            {
                _variable.HelpFile.LaunchFile();
            }
            catch (Exception ex)
            {
                _Logger.LogError(ex, "[{name}], Unexpected error occurred. '{error}'", nameof(BtnHelp_Click), ex.Message);
                MessageBox.Show(ResourceFormats.UnexpectedErrorOccured(ex.Message), Resources.ErrorTitleCellEditorVariableHelp, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Steps run in order: read-only guard, mandatory-value check, handler validation, then
        /// write-back for updatable views. Result.VariableValue is set only when all of them pass.
        /// </summary>
        private void BtnSave_Click(object sender, EventArgs e)
        {
            if (_activeInputHandler.ReadOnly)
            {
                MessageBox.Show(Resources.ErrorCellEditorReadOnlyVariable, Resources.ErrorTitleCellEditoryReadOnlyVariable, MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }

            try
            {
                // A blank value is rejected unless CanSaveEmptyValue allows it for this variable.
                if (string.IsNullOrWhiteSpace(_activeInputHandler.Value) && !CanSaveEmptyValue())
                {
                    MessageBox.Show(Resources.ErrorValueIsMandatory, Resources.ErrorTitleCellEditorValidationError, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                string error = _activeInputHandler.GetValidationError();
                if (!string.IsNullOrEmpty(error))
                {
                    MessageBox.Show(error, Resources.ErrorTitleCellEditorValidationError, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                // A failed write has already set DialogResult and Result inside
                // TryUpdateCurrentRecord, so this only closes. On a summarized view nothing is
                // written, and the value is still returned to the caller.
                if (IsCurrentViewUpdatable() && !TryUpdateCurrentRecord())
                {
                    Close();
                    return;
                }

                DialogResult = DialogResult.OK;
                Result.VariableValue = _activeInputHandler.Value;
                Result.ReadOnly = _activeInputHandler.ReadOnly;
                Close();
            }
            catch (Exception ex)
            {
                _Logger.LogError(ex, "[{name}], Unexpected error occurred. '{error}'", nameof(BtnSave_Click), ex.Message);
                Result.Cancelled = true;
                Result.ErrorMessage = ResourceFormats.UnexpectedErrorOccured(ex.Message);
                DialogResult = DialogResult.Cancel;
                MessageBox.Show(ResourceFormats.UnexpectedErrorOccured(ex.Message), Resources.ErrorTitleCellEditorValidationError, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Variables numbered 1 and 2 can never be saved empty. Any other variable may be empty
        /// unless Required is "Y" (any letter case) and Sample is 1 or less; for example, Required
        /// "y" with Sample 5 still allows an empty value.
        /// </summary>
        private bool CanSaveEmptyValue()
        {
            if (_variable.VariableNo < 3) { return false; }

            return !string.Equals(_variable.Required, "Y", StringComparison.OrdinalIgnoreCase) || _variable.Sample > 1;
        }

        /// <summary>
        /// Summarized views are treated as not writable back to records.
        /// </summary>
        private bool IsCurrentViewUpdatable()
        {
            return !_config.RepositoryWrapper.CurrentViewIsSummarized;
        }

        /// <summary>
        /// Writes the edited value into the current application record. Each failure path sets
        /// Result and DialogResult itself and returns false, so BtnSave_Click only has to close the
        /// dialog.
        /// </summary>
        private bool TryUpdateCurrentRecord()
        {
            if (!IsCurrentViewUpdatable()) { return false; }

            QWRepositoryWrapper repositoryWrapper = _config.RepositoryWrapper;
            ConnectionWrapper connection = repositoryWrapper.Connection;
            if (connection == null)
            {
                _Logger.LogError("[{name}], Repository connection is not available.", nameof(BtnSave_Click));
                Result.Cancelled = true;
                Result.ErrorMessage = Resources.ErrorRepositoryConnectionNotAvailable;
                DialogResult = DialogResult.Cancel;
                MessageBox.Show(Resources.ErrorRepositoryConnectionNotAvailable, Resources.ErrorTitleCellEditorValidationError, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }

            QWTransactionInformation transactionInformation = new QWTransactionInformation
            {
                UserName = repositoryWrapper.CurrentUserName,
                AdminOverrideUserName = _overrideProtectedUserName,
                ViewName = repositoryWrapper.CurrentViewName,
                ViewNo = repositoryWrapper.CurrentViewNo
            };

            // The connection's record pointer must be moved to the application record before the
            // value is read or written.
            if (!connection.SetRecordPointer(repositoryWrapper.CurrentApplicationRecordPosition))
            {
                Result.Cancelled = false;
                Result.ErrorMessage = Resources.ErrorDataFailedToLocateRecordForUpdate;
                DialogResult = DialogResult.Cancel;
                MessageBox.Show(Resources.ErrorDataFailedToLocateRecordForUpdate, Resources.ErrorTitleCellEditorValidationError, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }

            // A deleted record is reported as an error, but with DialogResult OK and not marked as
            // cancelled, unlike the failure to locate the record.
            if (connection.CurrentRecordIsDeleted)
            {
                Result.Cancelled = false;
                Result.ErrorMessage = Resources.ErrorDataRecordIsDeleted;
                DialogResult = DialogResult.OK;
                MessageBox.Show(Resources.ErrorDataRecordIsDeleted, Resources.ErrorTitleCellEditorValidationError, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }

            // Concurrency check: the stored value is compared with the application value read when
            // the dialog opened. On a difference the user must confirm, and the default button is
            // Cancel, so pressing Enter keeps the other user's value.
            string currentValue = connection.GetValue(_variable.ApplicationVariableNo);
            string originalValue = string.IsNullOrWhiteSpace(_config.ApplicationInitialValue) ? string.Empty : _config.ApplicationInitialValue;
            if (!AreVariableValuesEquivalent(currentValue, originalValue) &&
                MessageBox.Show(ResourceFormats.ValueChangedByAnotherUser(_activeInputHandler.Value, currentValue), Resources.ErrorDataRecordHasChangedTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) == DialogResult.Cancel)
            {
                Result.Cancelled = true;
                DialogResult = DialogResult.Cancel;
                return false;
            }

            // A handler may return several variable numbers with values; each is set on the
            // connection before the single SaveChanges call.
            foreach (KeyValuePair<int, string> keyValuePair in _activeInputHandler.GetUpdatedValues(_config.RepositoryWrapper))
            {
                connection.SetValue(keyValuePair.Key, keyValuePair.Value);
            }

            connection.SaveChanges(transactionInformation, _originalValues);

            // The output file is written only when the repository is on its last record. A write
            // failure only shows a message; the save still counts as done.
            if (_config.RepositoryWrapper.IsOnLastRecord && !TryWriteToOutputFile())
            {
                MessageBox.Show(ResourceFormats.FailedToWriteToOutputFile(_variable.OutputFile), Resources.ErrorTitleCellEditorWriteOutput, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            return true;
        }

        /// <summary>
        /// Date/time and text values must match exactly. For other types, two blank values are
        /// equal, values that parse as decimals compare by number so "1.50" equals "1.5", and
        /// anything else falls back to an exact match.
        /// </summary>
        private bool AreVariableValuesEquivalent(string currentValue, string originalValue)
        {
            if (_variable.Type == QWDataFieldTypes.DateTime ||
                _variable.Type == QWDataFieldTypes.Text)
            {
                return string.Equals(currentValue, originalValue, StringComparison.Ordinal);
            }

            if (string.IsNullOrWhiteSpace(currentValue) && string.IsNullOrWhiteSpace(originalValue))
            {
                return true;
            }

            if (TryParseDecimal(currentValue, out var currentDecimalValue) &&
                TryParseDecimal(originalValue, out var originalDecimalValue))
            {
                return currentDecimalValue == originalDecimalValue;
            }

            return string.Equals(currentValue, originalValue, StringComparison.Ordinal);
        }

        /// <summary>
        /// Tries the current culture first, so user-formatted numbers parse as displayed; the
        /// invariant culture is the fallback for text the current culture rejects.
        /// </summary>
        private static bool TryParseDecimal(string value, out decimal result)
        {
            if (decimal.TryParse(value, NumberStyles.Number, CultureInfo.CurrentCulture, out result))
            {
                return true;
            }

            return decimal.TryParse(value, NumberStyles.Number, CultureInfo.InvariantCulture, out result);
        }

        /// <summary>
        /// Marks the dialog as cancelled; the FormClosed handler recomputes Cancelled from the
        /// close reason afterwards.
        /// </summary>
        private void BtnCancel_Click(object sender, EventArgs e)
        {
            try
            {
                DialogResult = DialogResult.Cancel;
                Result.Cancelled = true;
                Close();
            }
            catch (Exception ex)
            {
                _Logger.LogError(ex, "[{name}], Unexpected error occurred. '{error}'", nameof(BtnCancel_Click), ex.Message);
                Result.ErrorMessage = ex.Message;
                MessageBox.Show(ResourceFormats.UnexpectedErrorOccured(ex.Message), Resources.ErrorTitleCellEditorCancel, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Reads a single value through the COM wrapper, which the using block disposes, and hands
        /// it to the active handler. A failed read leaves the current value untouched.
        /// </summary>
        private void BtnReadInput_Click(object sender, EventArgs e)
        {
            try
            {
                if (string.IsNullOrWhiteSpace(_variable.InputFile)) 
                {
                    MessageBox.Show(Resources.ErrorCellEditorInputFileNotSpecified, Resources.ErrorTitleCellEditorReadInput, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return; 
                }

                using (var comSrv = new QWCOMSrvClassWrapper())
                {
                    if (!comSrv.TryReadFromInputFile(_variable.InputFile, out var value))
                    {
                        MessageBox.Show(ResourceFormats.FailedToReadFromInputFile(_variable.InputFile), Resources.ErrorTitleCellEditorReadInput, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        return;
                    }
                    _activeInputHandler.Value = value;
                }
            }
            catch (Exception ex)
            {
                _Logger.LogError(ex, "[{name}], Unexpected error occurred while reading input file.", nameof(BtnReadInput_Click));
                MessageBox.Show(ResourceFormats.UnexpectedErrorOccured(ex.Message), Resources.ErrorTitleCellEditorReadInput, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// A variable without an output file counts as written successfully. Otherwise the handler
        /// supplies the value in the format the output file expects.
        /// </summary>
        private bool TryWriteToOutputFile()
        {
            if (string.IsNullOrWhiteSpace(_variable.OutputFile))
            {
                return true;
            }

            var formattedValue = _activeInputHandler.GetFormattedValueForOutputFile();
            using (var comSrvCls = new QWCOMSrvClassWrapper())
            {
                return comSrvCls.TryWriteToOutputFile(_variable.OutputFile, formattedValue);
            }
        }

        /// <summary>
        /// Toggles between the protected and overridden states. Either way the IO buttons and the
        /// Save panel are re-evaluated, because the handler's ReadOnly flag may have changed. A
        /// failed unprotect leaves the flag false and shows an error.
        /// </summary>
        private void BtnOverrideProtected_Click(object sender, EventArgs e)
        {
            if (_isProtectedOverrideActive)
            {
                ProtectVariable();
                _isProtectedOverrideActive = false;
                ConfigureInputOutputButtons();
                ConfigureSavePanel();
            }
            else
            {
                if (TryUnprotectVariable())
                {
                    _isProtectedOverrideActive = true;
                }
                else
                {
                    MessageBox.Show(Resources.ErrorCellEditorUnableToUnprotectVariable, Resources.ErrorCellEditorTitleUnprotect, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }

                ConfigureInputOutputButtons();
                ConfigureSavePanel();
            }
        }

        /// <summary>
        /// Returns the handler to its protected state and clears the override user so that later
        /// saves no longer report an admin override.
        /// </summary>
        private void ProtectVariable()
        {
            if (!_variable.Protected) { return; }
            _activeInputHandler.ResetProtected();
            lblProtectedMessage.Text = Resources.CellEditorVariableIsProtected;
            BtnOverrideProtected.Text = Resources.CellEditorOverrideProtectedVariable;
            _overrideProtectedUserName = null;
        }

        /// <summary>
        /// An unprotected variable needs no override and succeeds at once. Otherwise admin
        /// overrides must be allowed globally, and the user who authenticates in the dialog must
        /// hold AllowOverrideProtectedFields; a cancelled dialog returns null and fails.
        /// </summary>
        private bool TryUnprotectVariable()
        {
            if (!_variable.Protected)
            {
                return true; // Unprotection not really necessary.
            }

            var securityProvider = new SecurityProvider();
            if (!securityProvider.AllowAdminOverrideProtectedFields)
            {
                return false; // Unprotection not allowed.
            }

            // Context shown in the auth dialog, e.g. file name "File1" with view "View1" gives
            // "File1 [View1]".
            string applicationInfo = _config.RepositoryWrapper.FileName;
            if (!string.IsNullOrWhiteSpace(_config.RepositoryWrapper.CurrentViewName))
            {
                applicationInfo += " [" + _config.RepositoryWrapper.CurrentViewName + "]";
            }

            //retrieve From the Auth Code dialogue box
            var securityUser =
                securityProvider.ShowAuthDialogWithApplicationInfo(Handle, Text,
                    Resources.CellEditorAuthenticationRequiredForProtectVariableOverride,
                    applicationInfo, nameof(SecurityOptions.AllowAdminOverrideProtectedFields), string.Empty);
            if (securityUser == null || !securityUser.AllowOverrideProtectedFields)
            {
                return false; // Unprotection failed.
            }

            // The user is remembered so TryUpdateCurrentRecord can record who authorized the
            // change.
            _overrideProtectedUserName = securityUser.UserName;
            _activeInputHandler.Unprotect();
            lblProtectedMessage.Text = Resources.CellEditorVariableOverrideEnabled;
            BtnOverrideProtected.Text = Resources.CellEditorProtectVariable;
            _isProtectedOverrideActive = true;
            return true; // Authentication successful, variable unprotected.
        }

        /// <summary>
        /// Focus is set in Shown rather than Load because a control can only take focus once the
        /// form is visible.
        /// </summary>
        private void SingleVariableDataEntryDialog_Shown(object sender, EventArgs e)
        {
            if (_activeInputHandler != null && _activeInputHandler.InitialFocus != null)
            {
                _activeInputHandler.InitialFocus.Select();
            }
        }

        /// <summary>
        /// F9 acts as a shortcut for the previous-value button, but only while that button is
        /// visible and enabled, so the same rules apply as for a click.
        /// </summary>
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            if (keyData == Keys.F9 && BtnFillFromPrevious.Visible && BtnFillFromPrevious.Enabled)
            {
                BtnFillFromPrevious_Click(this, EventArgs.Empty);
                return true;
            }

            return base.ProcessCmdKey(ref msg, keyData);
        }

        /// <summary>
        /// Loads the previous record's formatted value into the handler. ShowPopupKey is forced on
        /// while reading and restored in finally, the same way as in EnsureInitialValueIsSet.
        /// </summary>
        private void BtnFillFromPrevious_Click(object sender, EventArgs e)
        {
            bool _originalShowPopupKey = _config.RepositoryWrapper.ShowPopupKey;
            try
            {
                _config.RepositoryWrapper.ShowPopupKey = true;
                _activeInputHandler.Value = _config.RepositoryWrapper.GetPreviousFormattedValueForVariable(_variable.VariableNo);
            }
            catch (Exception ex)
            {
                _Logger.LogError(ex, "[{name}], Unexpected error occurred while filling from previous value.", nameof(BtnFillFromPrevious_Click));
                MessageBox.Show(ResourceFormats.UnexpectedErrorOccured(ex.Message), Resources.ErrorTitleCellEditorReadPreviousValue, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally
            {
                _config.RepositoryWrapper.ShowPopupKey = _originalShowPopupKey;
            }
        }

        /// <summary>
        /// One logger shared by all instances of the dialog.
        /// </summary>
        private static readonly QWLogger _Logger = new QWLogger(typeof(SingleVariableDataEntryDialog));
    }
}
