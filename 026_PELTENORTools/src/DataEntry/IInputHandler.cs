namespace PELTENOR.Tools.DataEntry
{    
    /// <summary>
    /// Contract for the control that collects the single value shown by the data entry dialog.
    /// </summary>
    public interface IInputHandler
    {  
        // Configures the input control with the provided initial value.
        bool Configure(string initialValue);

        // Indicates whether the input control is read-only. If true, user cannot modify the value.
        // In this case, the dialog will close immediately.
        bool ReadOnly { get; }
    
        /// <summary>
        /// The entered value as text, returned to the dialog caller.
        /// </summary>
        string Value { get; }

        // Verifies the entered data for issues.
        string GetValidationError();
    }
}
