/*
 * Builds user-facing data entry messages by inserting arguments into localized resource strings
 * with string.Format. Each helper passes its arguments in order, so the first fills {0}, the
 * second {1} and so on. A resource whose placeholders don't match the argument count either leaves
 * values out or throws FormatException.
 */
namespace PELTENOR.UI.WinForms.Features.DataEntry
{
    internal static class ResourceFormats
    {
        public static string PopupFileDoesNotExist(string filePath) => string.Format(Resources.ErrorCellEditorPopupFileDoesNotExist, filePath);
        public static string ReadFromInputFileToolTip(string filePath) => string.Format(Resources.CellEditorReadInputToolTip, filePath);
        public static string FailedToReadFromInputFile(string filePath) => string.Format(Resources.ErrorCellEditorFailedToReadFromInputFile, filePath);
        public static string FailedToWriteToOutputFile(string filePath) => string.Format(Resources.ErrorCellEditorFailedToWriteToOutput, filePath);
        public static string UnexpectedErrorOccured(string errorMessage) => string.Format(Resources.ErrorUnexpectedErrorOccured, errorMessage);
        /// <summary>
        /// The value fills {0} and the path {1}, the same order as
        /// SuccessfullyWroteValueToOutputFile.
        /// </summary>
        public static string WriteValueToOutputFile(string value, string filePath) => string.Format(Resources.QuestionCellEditorWriteValueToOutputFile, value, filePath);
        /// <summary>
        /// Here the path comes first and the validation error second.
        /// </summary>
        public static string CannotWriteOutputDueToValidationError(string filepath, string error) => string.Format(Resources.ErrorCellEditorCannotWriteOutputDueToValidation, filepath, error);
        public static string SuccessfullyWroteValueToOutputFile(string value, string filePath) => string.Format(Resources.CellEditorWriteOutputSuccess, value, filePath);
        public static string SupportedFiles(string patternList, string filterPattern) => string.Format(Resources.CellEditorFileFormatsSupportedFiles, patternList, filterPattern);
        public static string FileDoesNotExist(string filePath) => string.Format(Resources.ErrorCellEditorSpecifiedFileDoesNotExist, filePath);
        public static string MaskedInputDescription(string mask) => string.Format(Resources.CellEditorMaskedInputValidationMessage, mask);
        public static string RangeForVariable(string variable) => string.Format(Resources.CellEditorRangeForVariable, variable);
        /// <summary>
        /// InputHanlderTime passes "HH:mm:ss", the format its masked box accepts.
        /// </summary>
        public static string InvalidTimeFormat(string formatToUse) => string.Format(Resources.CellEditorTimeInputInvalidFormat, formatToUse);
        public static string InvalidDateFormat(string formatToUse) => string.Format(Resources.CellEditorDateInputInvalidFormat, formatToUse);
        /// <summary>
        /// The decimals are formatted under the current culture, so the decimal separator in the
        /// message follows the user's settings.
        /// </summary>
        public static string NumericInputOutOfRange(decimal variable, decimal min, decimal max) => string.Format(Resources.CellEditorNumericInputOutOfRange, variable, min, max);
        /// <summary>
        /// The old value goes to {0} and the new value to {1}.
        /// </summary>
        public static string ValueChangedByAnotherUser(string oldValue, string newValue) => string.Format(Resources.ErrorCellEditorValueChangedByAnotherUser, oldValue, newValue);
    }
}
