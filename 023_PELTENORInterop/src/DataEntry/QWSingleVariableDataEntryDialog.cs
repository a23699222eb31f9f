/*
 * Bridges a COM caller to a WinForms single-variable entry dialog. ShowDialog takes a loosely
 * typed config plus repository and select objects, and wraps the latter two in a
 * QWRepositoryWrapper for the dialog's lifetime. It then copies the dialog's outcome into a
 * COM-visible result object. Failures are reported through HasError and ErrorMessage on that
 * result rather than thrown.
 */
using QW.Logging;
using PELTENOR.LegacyCOM.Interop.QWRep60;
using System;
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.DataEntry
{
    [ComVisible(true)]
    [Guid("0D46D44B-119A-46EA-98B2-11BDEE4A6A0F")]
    [ClassInterface(ClassInterfaceType.None)]
    public class QWSingleVariableDataEntryDialog : IQWSingleVariableDataEntryDialog
    {
        private static readonly QWLogger _Logger = new QWLogger(typeof(QWSingleVariableDataEntryDialog));

        public QWSingleVariableDataEntryDialog()
        {
            _Logger.LogDebug("[{name}], Constructor called.", nameof(QWSingleVariableDataEntryDialog));
        }

        /// <summary>
        /// Config, repository and select are typed as object for COM. A null config falls back to
        /// an all-default config. A config of any other type returns an error result without
        /// showing a dialog.
        /// </summary>
        public IQWSingleVariableDataEntryDialogResult ShowDialog(object config, object qwRepository, object qwSelect)
        {
            var result = new QWSingleVariableDataEntryDialogResult();
            if(config == null)
            {
                config = new QWSingleVariableDataEntryDialogConfig();
            }
            var dialogConfig = config as IQWSingleVariableDataEntryDialogConfig;
            if (dialogConfig == null)
            {
                _Logger.LogError("[{name}], Config not of expected type.", nameof(ShowDialog));
                result.ErrorMessage = "Config not of expected type.";
                result.HasError = true;
                return result;
            }

            _Logger.LogInfo("[{name}], ShowDialog called with Title: {title}, VariableIndex: {index}, InitialValue: {initialValue}",
                nameof(ShowDialog), dialogConfig.Title, dialogConfig.VariableIndex, dialogConfig.InitialValue);

            try
            {
                // The wrapper is disposed when this block exits, which is after the modal dialog
                // has closed and its result has been copied.
                using (var repository = new QWRepositoryWrapper(qwRepository, qwSelect))
                {
                    var dialog = new PELTENOR.UI.WinForms.Features.DataEntry.SingleVariableDataEntryDialog(
                        new PELTENOR.UI.WinForms.Features.DataEntry.SingleVariableDataEntryDialogConfig() { Title = dialogConfig.Title, 
                            VariableIndex = dialogConfig.VariableIndex, InitialValue = dialogConfig.InitialValue,
                            VariableName = dialogConfig.VariableName, RepositoryWrapper = repository});
                    dialog.ShowDialog();
                    result.Cancelled = dialog.Result.Cancelled;
                    result.ErrorMessage = dialog.Result.ErrorMessage;
                    result.VariableValue = dialog.Result.VariableValue;
                    // HasError is set whenever the dialog reports an error message.
                    result.HasError = !string.IsNullOrEmpty(result.ErrorMessage);
                    return result;
                }
            }
            catch (Exception ex)
            {
                // Any exception, including one from building the wrapper, is logged in full. The
                // caller gets only a fixed message.
                _Logger.LogError(ex, "[{name}], Error occurred trying to show single variable data entry dialog.", nameof(ShowDialog));
                result.ErrorMessage = "Failed to show single variable data entry dialog.";
                result.HasError = true;
                return result;
            }
        }
    }

    [ComVisible(true)]
    [Guid("8E35DCFC-73D7-4DA2-A23B-7A32AA1EEF2E")]
    [ClassInterface(ClassInterfaceType.None)]
    public class QWSingleVariableDataEntryDialogResult : IQWSingleVariableDataEntryDialogResult
    {
        /// <summary>
        /// ReadOnly is never assigned by ShowDialog, so it keeps its default.
        /// </summary>
        public bool ReadOnly { get; set; }
        public string VariableValue { get; set; }
        public string ErrorMessage { get; set; }
        public bool HasError { get; set; }
        public bool Cancelled { get; set; }

        /// <summary>
        /// Starts as a non-cancelled result with empty strings, so error paths that set only
        /// ErrorMessage and HasError still return an empty VariableValue rather than null.
        /// </summary>
        public QWSingleVariableDataEntryDialogResult()
        {
            VariableValue = string.Empty;
            ErrorMessage = string.Empty;
            HasError = false;
        }
    }

    [ComVisible(true)]
    [Guid("2D1AF905-B9D5-4C27-8CD5-8BBD4A60D395")]
    [ClassInterface(ClassInterfaceType.None)]
    public class QWSingleVariableDataEntryDialogConfig : IQWSingleVariableDataEntryDialogConfig
    {
        public string Title { get; set; }
        public int VariableIndex { get; set; }
        public string InitialValue { get; set; }
        public string VariableName { get; set; }

        /// <summary>
        /// Title, InitialValue and VariableName start null and VariableIndex starts at 0; this is
        /// the config ShowDialog uses when the caller passes null.
        /// </summary>
        public QWSingleVariableDataEntryDialogConfig()
        {
            Title = null;
            VariableIndex = 0;
            InitialValue = null;
            VariableName = null;
        }
    }
}
