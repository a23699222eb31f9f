/*
 * Holds the settings a single-variable data entry dialog is opened with: its title, the repository
 * wrapper, the variable's index and name, and its initial and application initial values, plus a
 * copy constructor for duplicating a configuration.
 */
using PELTENOR.LegacyCOM.Interop.QWRep60;

namespace PELTENOR.UI.WinForms.Features.DataEntry
{
    public class SingleVariableDataEntryDialogConfig
    {
        public string Title { get; set; } = "Data Entry";
        public SingleVariableDataEntryDialogConfig()
        {
        }
        public SingleVariableDataEntryDialogConfig(SingleVariableDataEntryDialogConfig config)
            : this()
        {
            // Each property is copied one by one; a null source leaves the defaults, so Title
            // stays "Data Entry".
            if (config != null) {
                Title = config.Title;
                RepositoryWrapper = config.RepositoryWrapper;
                VariableIndex = config.VariableIndex;
                InitialValue = config.InitialValue;
                VariableName = config.VariableName;
                ApplicationInitialValue = config.ApplicationInitialValue;
            }
        }
        public QWRepositoryWrapper RepositoryWrapper { get; set; }
        public int VariableIndex { get; set; }
        public string InitialValue { get; set; }
        public string ApplicationInitialValue { get; set; }
        public string VariableName { get; set; }
    }
}
