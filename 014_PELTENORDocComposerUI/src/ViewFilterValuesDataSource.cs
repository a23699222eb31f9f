using PELTENOR.Logging;
using PELTENOR.LegacyCOM.Interop;
using PELTENOR.LegacyCOM.Interop.QWRep60;
using System.Collections.Generic;
using System.Linq;

namespace PELTENOR.DocComposer.UI
{
    /// <summary>
    /// Display form of one view filter condition; every member is text so it can be shown directly
    /// in a grid.
    /// </summary>
    public class ViewFilterEntry
    {
        /// <summary>
        /// Logical operator (And/Or) for this condition.
        /// </summary>
        public string AndOr { get; set; } 

        /// <summary>
        /// Variable (field) name being tested.
        /// </summary>
        public string VariableName { get; set; }

        /// <summary>
        /// Operator/condition text (for example, equals/between/like).
        /// </summary>
        public string Condition { get; set; }

        /// <summary>
        /// Value or comparison value used by the condition.
        /// </summary>
        public string Value { get; set; }

        /// <summary>
        /// Indicates whether this condition starts a filter group.
        /// </summary>
        public string GroupStart { get; set; }

        /// <summary>
        /// Indicates whether this condition ends a filter group.
        /// </summary>
        public string GroupEnd { get; set; }

        /// <summary>
        /// Creates a <see cref="ViewFilterEntry"/> from a native QWRep COM filter entry.
        /// </summary>
        public static ViewFilterEntry FromQWAccessFilterEntry(QWFilterEntryWrapper filterEntry)
        {
            // A null entry becomes an entry whose members are all null.
            if (filterEntry == null) return new ViewFilterEntry();

            // VariableName is left unset here; the caller fills it in from the field number.
            return new ViewFilterEntry
            {
                AndOr = filterEntry.AndOr == QWFilterLogicalOperators.None ? "" : filterEntry.AndOr.ToString(),
                Condition = filterEntry.Condition,
                Value = filterEntry.Value,
                GroupStart = filterEntry.GroupStart ? "(" : "",
                GroupEnd = filterEntry.GroupEnd ? ")" : ""
            };
        }
    }

    public class ViewFilterValuesDataSource
    {
        // Logging for timing plugin methods
        private readonly QWLogger _TimingLogger = new QWLogger(typeof(ViewFilterValuesDataSource), true);

        // Cached filter entries loaded from the current view.
        private List<ViewFilterEntry> _filterValues;

        private List<ViewFilterEntry> FilterValues
        {
            get
            {
                if (_filterValues == null) LoadFilterValues();
                return _filterValues;
            }
        }

        /// <summary>
        /// Loads the currently open application view and returns whether it has any filters set.
        /// </summary>
        public bool HasFilterValues()
        {
            // Opens a fresh repository session on each call instead of using the cached entries,
            // so it reflects the view as currently stored.
            return new ExecutionTimer(_TimingLogger, nameof(HasFilterValues)).Using(timer =>
            {
                using (var repository = new QWRepositoryWrapper())
                {
                    DocumentProperties docProperties = ComposerDialog.DocumentProperties;
                    repository.Initialize(docProperties.ApplicationFileName);
                    repository.LoadView(docProperties.ViewName);
                    return repository.CurrentViewFilters.Any();
                }
            });
        }

        /// <summary>
        /// Loads the currently open application view and stores readable filter entries.
        /// </summary>
        private void LoadFilterValues()
        {
            new ExecutionTimer(_TimingLogger, nameof(LoadFilterValues)).Using(timer =>
            {
                _filterValues = new List<ViewFilterEntry>();

                using (var repository = new QWRepositoryWrapper())
                {
                    DocumentProperties docProperties = ComposerDialog.DocumentProperties;
                    repository.Initialize(docProperties.ApplicationFileName);
                    repository.LoadView(docProperties.ViewName);

                    var variables = repository.GetRawApplicationVariables();
                    foreach (var filter in repository.CurrentViewFilters)
                    {
                        var value = ViewFilterEntry.FromQWAccessFilterEntry(filter);

                        // Field number zero stands for the record date and time rather than a
                        // variable, so it gets a fixed name.
                        if (filter.FieldNo == 0)
                        {
                            value.VariableName = "Record Date and Time";
                            _filterValues.Add(value);
                        }
                        else
                        {
                            // Names are looked up among all application variables, not only those
                            // in the view.
                            var variable = variables.FirstOrDefault(v => v.VariableNo == filter.FieldNo);
                            if (variable != null)
                            {
                                value.VariableName = variable.Name;
                            }
                            else
                            {
                                // When no variable matches, the number is shown instead, e.g.
                                // field 42 appears as "V #42".
                                value.VariableName = $"V #{filter.FieldNo}";
                            }
                            
                            _filterValues.Add(value);
                        }
                    }
                }
            });
        }

        /// <summary>
        /// Filters loaded view filter entries against a case-insensitive text search.
        /// </summary>
        /// <param name="filter">Text criteria to match against variable name or value.</param>
        /// <returns>A filtered set of view filter entries.</returns>
        public IReadOnlyList<ViewFilterEntry> GetFilteredValues(string filter)
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetFilteredValues)).Using(timer =>
            {
                // A null filter throws here because ToLower is called before the empty check.
                filter = filter.ToLower();
                var values = FilterValues;

                if (!string.IsNullOrEmpty(filter))
                {
                    // Throws if an entry's Value is null, which happens for entries built from a
                    // null native entry.
                    values = _filterValues.FindAll(v => v.VariableName.ToLower().Contains(filter) || v.Value.ToLower().Contains(filter));
                }

                return values;
            });
        }
    }
}
