using PELTENOR.Logging;
using PELTENOR.LegacyCOM.Interop.QWRep60;
using System.Collections.Generic;
using System.Linq;

namespace PELTENOR.DocComposer.UI
{
    /// <summary>
    /// Handles the retrieval and management of variable data from the PELTENOR Access repository.
    /// Provides methods for loading variables, retrieving properties, and filtering variables based on search criteria.
    /// </summary>
    public class VariablesDataSource
    {
        // Logging for timing plugin methods
        private readonly QWLogger _TimingLogger = new QWLogger(typeof(VariablesDataSource), true);
        
        // Cached variables loaded from the current view
        private List<QWDataFieldWrapper> _variables;

        /// <summary>
        /// Gets the list of variables, loading them from the repository if they haven't been loaded yet.
        /// </summary>
        private List<QWDataFieldWrapper> Variables
        {
            // The first read loads from the repository; every later read reuses the cached list
            // for the lifetime of this instance.
            get
            {
                if (_variables == null) LoadVariables();
                return _variables;
            }
        }

        // Collection of unique properties across all variables
        private List<string> _properties;

        /// <summary>
        /// Gets the list of unique properties across all variables, loading them from the repository if they haven't been loaded yet.
        /// </summary>
        private List<string> Properties
        {
            get
            {
                // Property names are the distinct union of keys across all variables, in
                // first-seen order.
                if (_properties == null)
                {
                    _properties = new List<string>();
                    // This reloads the variables even when they are already cached, replacing the
                    // cached list with a freshly loaded one.
                    LoadVariables();
                    _properties.AddRange(Variables.SelectMany(v => v.Properties.Keys).Distinct());
                }

                return _properties;
            }
        }

        /// <summary>
        /// Retrieves the properties of a variable given its value number.
        /// </summary>
        /// <param name="variableNo">The value number of the variable.</param>
        /// <returns>A dictionary containing the properties of the variable, where the key is the property name and the value is the property value.</returns>
        public Dictionary<string, string> GetPropertiesForVariableNo(int variableNo)
        {
            // Only the first variable with a matching number is used.
            QWDataFieldWrapper variable = Variables.FirstOrDefault(v => v.VariableNo == variableNo);
            // An unknown variable number yields an empty dictionary rather than the padded set of
            // property names.
            if (variable == null) return new Dictionary<string, string>();

            Dictionary<string, string> result = variable?.Properties.ToDictionary(kv => kv.Key, kv => kv.Value);

            // Pads the result so every known property name is present, with empty text for ones
            // this variable lacks, e.g. keys {A} against known {A, B} gives {A, B=""}.
            foreach (string property in Properties)
                if (!result.ContainsKey(property))
                    result[property] = string.Empty;

            return result;
        }

        /// <summary>
        /// Loads the variables from the PELTENOR Access repository.
        /// </summary>
        private void LoadVariables()
        {
            // Each load opens its own repository session on the application file and view from the
            // composer's current document properties, and disposes it afterwards.
            new ExecutionTimer(_TimingLogger, nameof(LoadVariables)).Using(timer =>
            {
                _variables = new List<QWDataFieldWrapper>();

                using (var repository = new QWRepositoryWrapper())
                {
                    DocumentProperties docProperties = ComposerDialog.DocumentProperties;
                    repository.Initialize(docProperties.ApplicationFileName);
                    repository.LoadView(docProperties.ViewName);
                    _variables.AddRange(repository.GetRawViewVariables());
                }
            });
        }

        /// <summary>
        /// Filters the variables based on the provided search criteria.
        /// </summary>
        /// <param name="filter">The search criteria to filter the variables.</param>
        /// <returns>A list of filtered variables that match the search criteria.</returns>
        public IReadOnlyList<QWDataFieldWrapper> GetFilteredVariables(string filter)
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetFilteredVariables)).Using(timer =>
            {
                // A null filter throws here because ToLower is called before the empty check.
                filter = filter.ToLower();
                // Reading Variables first ensures _variables is loaded before the query below uses
                // the field directly.
                var variables = Variables;

                if (!string.IsNullOrEmpty(filter))
                {
                    // Matches on name, number, type or units as case-insensitive substrings; units
                    // may be null and are treated as empty.
                    variables = _variables
                        .Where(v =>
                            v.Name.ToLower().Contains(filter) ||
                            v.VariableNo.ToString().Contains(filter) ||
                            v.Type.ToString().ToLower().Contains(filter) ||
                            (v.Units ?? string.Empty).ToLower().Contains(filter)
                        )
                        .ToList();
                }

                // With an empty filter the cached list itself is returned, not a copy.
                return variables;
            });
        }
    }
}
