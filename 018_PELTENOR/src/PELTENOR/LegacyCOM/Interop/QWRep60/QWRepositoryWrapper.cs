using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using PELTENOR.LegacyCOM.Interop.QWAccess60;
using QW.Logging;
using QwRep60;
using QWSelect60;

using Math = System.Math;

// ReSharper disable InconsistentNaming

namespace PELTENOR.LegacyCOM.Interop.QWRep60
{
    /// <summary>
    /// Wrapper for the QWRepository and QWSelect COM components.
    /// </summary>
    public class QWRepositoryWrapper : IDisposable
    {
        private static readonly QWLogger _TimingLogger = new QWLogger(typeof(QWRepositoryWrapper), true);
        private static readonly QWLogger _Logger = new QWLogger(typeof(QWRepositoryWrapper));
        private const int TIBSELECTION_FOR_RULES_CALCULATION = 2;

        private QWRepository _repository;
        private QWselect _select;
        private ConnectionWrapper _connection;
        private bool _disposed;
        private readonly bool _selectIsWrapped;
        private readonly bool _repositoryIsWrapped;

        /// <summary>
        /// Creates a new instance of the <see cref="QWRepositoryWrapper"/> class.
        /// </summary>
        public QWRepositoryWrapper()
        {
            // No COM here: the QwRep60 and QWSelect60 stand-ins are made directly
            // (CLSIDs A8130CC5-0AEB-483A-B6EA-018EB515CB40 and 1987C9F5-6D04-4182-B646-EBE7C932E24C).
            _repository = new QWRepository();
            _select = new QWselect();
        }

        /// <summary>
        /// Creates a new instance of the <see cref="QWRepositoryWrapper"/> class from existing QWRepository and
        /// QWselect instances that are managed by the caller.
        /// If you're unsure if you should use this constructor or not then don't :-)
        /// </summary>
        /// <param name="qwRepository">An existing QWRepository instance that is managed by the caller</param>
        /// <param name="qwSelect">An existing QWselect instance that is managed by the caller</param>
        /// <remarks>The caller retains ownership of the passed in dependencies and is responsible for releasing them</remarks>
        public QWRepositoryWrapper(object qwRepository, object qwSelect)
        {
            if (qwRepository == null) throw new ArgumentNullException(nameof(qwRepository));
            if (qwSelect == null) throw new ArgumentNullException(nameof(qwSelect));
            if (qwRepository is not QWRepository repository)
                throw new ArgumentException(
                    $"Expected parameter {nameof(qwRepository)} to be of type {typeof(QWRepository).FullName}, but was {qwRepository.GetType().FullName}.",
                    nameof(qwRepository));
            if (qwSelect is not QWselect select)
                throw new ArgumentException(
                    $"Expected parameter {nameof(qwSelect)} to be of type {typeof(QWselect).FullName}, but was {qwSelect.GetType().FullName}.",
                    nameof(qwSelect));

            _repository = repository;
            _select = select;
            _repositoryIsWrapped = true;
            _selectIsWrapped = true;

            IsDataLoaded = true;
        }

        public bool IsDataLoaded { get; private set; }

        /// <summary>
        /// Gets the connection wrapper for the loaded report (if data is loaded). 
        /// </summary>
        public ConnectionWrapper Connection
        {
            get
            {
                EnsureNotDisposed();

                // The connection wrapper is created lazily and cached; Initialize clears the cache
                // so that a newly opened file gets a new wrapper.
                if (_connection != null)
                    return _connection;
                // Returns null when QWselect has no connection yet, for example before Initialize;
                // callers check Connection for null before use.
                if (_select.QWaccess is not QWaccess60.Connection nativeConnection)
                    return null;
                _connection = new ConnectionWrapper(nativeConnection);
                return _connection;
            }
            private set
            {
                EnsureNotDisposed();
                if (ReferenceEquals(_connection, value)) return;
                _connection = value;
            }
        }

        /// <summary>
        /// Gets the title of the report / log sheet if loaded.
        /// </summary>
        public string Title
        {
            get
            {
                EnsureNotDisposed();

                return Connection == null ? string.Empty : Convert.ToString(Connection.Title) ?? string.Empty;
            }
        }

        /// <summary>
        /// Gets the filename for the currently loaded report.
        /// </summary>
        public string FileName
        {
            get
            {
                EnsureNotDisposed();

                return Convert.ToString(_select.Filename) ?? string.Empty;
            }
        }

        /// <summary>
        /// Gets the name of the current view
        /// </summary>
        public string CurrentViewName
        {
            get
            {
                EnsureNotDisposed();

                return Convert.ToString(_select.CurrentViewName) ?? string.Empty;
            }
        }

        /// <summary>
        /// Gets the identifier of the current user.
        /// </summary>
        public string CurrentUserName
        {
            get
            {
                EnsureNotDisposed();

                // Falls back to the Windows user name only when the converted identification is
                // null, not when it is empty.
                return Convert.ToString(_select.UserIdentification) ?? Environment.UserName;
            }
        }

        /// <summary>
        /// Gets the index of the current view.
        /// </summary>
        public int CurrentViewNo
        {
            get
            {
                EnsureNotDisposed();

                string viewName = CurrentViewName;

                // An empty view name yields 0, while a name that matches no application view
                // yields -1.
                if (string.IsNullOrWhiteSpace(viewName))
                    return 0;

                // Connection is dereferenced without a null check here, so this needs an
                // initialized report whenever a view name is set.
                var currentView =
                    Connection
                        .GetApplicationViews()
                        .FirstOrDefault(
                            x => string.Equals(x?.Name, viewName, StringComparison.OrdinalIgnoreCase));
                return currentView?.No ?? -1;
            }
        }

        /// <summary>
        /// Gets an enumeration of currently applied view filters.
        /// </summary>
        public QWFilterEntryWrapper[] CurrentAppliedFilters
        {
            get
            {
                EnsureNotDisposed();

                if (Connection == null || !IsDataLoaded)
                    return Array.Empty<QWFilterEntryWrapper>();
                return Connection.CurrentFilters;
            }
        }

        /// <summary>
        /// Gets if filters are defined to allow prompting the user for values.
        /// </summary>
        public bool CurrentViewHasPromptFilters
        {
            get
            {
                EnsureNotDisposed();

                // A filter whose value is exactly "?" once trimmed marks a prompt filter.
                return CurrentViewFilters.Any(x => x.Value.Trim() == "?");
            }
        }

        /// <summary>
        /// Gets if the current view is summarized.
        /// </summary>
        public bool CurrentViewIsSummarized
        {
            get
            {
                EnsureNotDisposed();

                return _select.SumBy > 0;
            }
        }

        /// <summary>
        /// Gets if a summarized view calculates alarms.
        /// </summary>
        public bool SummarizedViewCalculatesAlarms
        {
            get
            {
                EnsureNotDisposed();

                return _select.SumByCalculateAlarms;
            }
        }

        /// <summary>
        /// Gets any configured filters for the current view.
        /// </summary>
        public QWFilterEntryWrapper[] CurrentViewFilters
        {
            get
            {
                EnsureNotDisposed();

                var filters = new List<QWFilterEntryWrapper>();

                var wheres = _select.Where;
                // Each WhereType item and the collection are released after being copied into
                // wrappers, so the returned array holds no COM references.
                foreach (WhereType where in wheres)
                {
                    filters.Add(where.ToQWFilterEntryWrapper());
                    LegacyCOMUtils.SafeReleaseComObject(where, "WhereType");
                }

                LegacyCOMUtils.SafeReleaseComObject(wheres, "WhereType");
                return filters.ToArray();
            }
        }

        /// <summary>
        /// Gets or sets the variable corresponding to the data in the "check station"/Station column.
        /// </summary>
        public int CurrentVariableNo
        {
            get
            {
                EnsureNotDisposed();

                return _repository.CurrentField;
            }
            set
            {
                EnsureNotDisposed();
                if (value == _repository.CurrentField)
                    return;
                _repository.CurrentField = value;
            }
        }

        public int CurrentApplicationRecordPosition
        {
            get
            {
                EnsureNotDisposed();
                // Maps the 1-based repository position to the corresponding application record
                // position through the repository indexer.
                return _repository[CurrentRecordPosition];
            }
        }
        
        /// <summary>
        /// Gets whether the underlying repository contains any data
        /// </summary>
        public bool IsEmpty
        {
            get
            {
                EnsureNotDisposed();
                return RecordCount == 0;
            }
        }

        /// <summary>
        /// Gets whether the repository pointer is currently on the first record
        /// </summary>
        public bool IsOnFirstRecord
        {
            get
            {
                EnsureNotDisposed();
                // Positions are 1-based, so the first record is position 1 and an empty repository
                // is never on its first record.
                return _repository.RecordCount > 0 && CurrentRecordPosition == 1;
            }
        }

        /// <summary>
        /// Gets whether the repository pointer is currently on the last record
        /// </summary>
        public bool IsOnLastRecord
        {
            get
            {
                EnsureNotDisposed();
                var recordCount = RecordCount;
                return recordCount > 0 && CurrentRecordPosition == recordCount;
            }
        }

        /// <summary>
        /// Gets or sets the current repository record (index position pointer)
        /// </summary>
        /// <remarks>Remember that this is a 1-based position index</remarks>
        public int CurrentRecordPosition
        {
            get
            {
                EnsureNotDisposed();
                return _repository.CurrentRecord;
            }
            set
            {
                EnsureNotDisposed();
                _repository.CurrentRecord = value;
            }
        }

        /// <summary>
        /// Gets the currently loaded repository records amount
        /// </summary>
        public int RecordCount
        {
            get
            {
                EnsureNotDisposed();
                return _repository.RecordCount;
            }
        }

        /// <summary>
        /// Gets/sets whether the underlying QWRepository is configured to
        /// show popup alarm messages when used in a QW Runner host that supports it
        /// </summary>
        public bool ShowPopupKey
        {
            get
            {
                EnsureNotDisposed();
                return _repository.ShowPopupKey;
            }
            set
            {
                EnsureNotDisposed();
                _repository.ShowPopupKey = value;
            }
        }

        /// <summary>
        /// Gets or sets the date format used for formatting
        /// </summary>
        public string DateFormat
        {
            get
            {
                EnsureNotDisposed();
                return _repository.DateFormat;
            }
            set
            {
                EnsureNotDisposed();
                // The comparison ignores case, so a value that differs only in letter case leaves
                // both the repository and the field formats unchanged.
                if (string.Equals(value, _repository.DateFormat, StringComparison.OrdinalIgnoreCase))
                    return;
                
                _repository.DateFormat = value;

                var fields = _repository.Fields;
                try
                {
                    // The date field is item 1 and the time field item 2 of the fields collection;
                    // a count above 2 is required before touching either, and the repository-level
                    // format is set even when the fields are not.
                    if (fields is { Count: > 2 })
                    {
                        var dateField = fields[1];
                        try
                        {
                            dateField.FormatString = value;
                        }
                        finally
                        {
                            LegacyCOMUtils.SafeReleaseComObject(dateField, "QWDataField");
                        }
                    }
                }
                finally
                {
                    LegacyCOMUtils.SafeReleaseComObject(fields, "QWDataFields");
                }
            }
        }

        /// <summary>
        /// Gets or sets the time format used for formatting
        /// </summary>
        public string TimeFormat
        {
            get
            {
                EnsureNotDisposed();
                return _repository.TimeFormat;
            }
            set
            {
                EnsureNotDisposed();
                // The comparison ignores case, so a value that differs only in letter case leaves
                // both the repository and the field formats unchanged.
                if (string.Equals(value, _repository.TimeFormat, StringComparison.OrdinalIgnoreCase))
                    return;

                _repository.TimeFormat = value;

                var fields = _repository.Fields;
                try
                {
                    if (fields is { Count: > 2 })
                    {
                        // Item 2 of the fields collection is the time field, mirroring the date
                        // field at item 1 in DateFormat.
                        var timeField = fields[2];
                        try
                        {
                            timeField.FormatString = value;
                        }
                        finally
                        {
                            LegacyCOMUtils.SafeReleaseComObject(timeField, "QWDataField");
                        }
                    }
                }
                finally
                {
                    LegacyCOMUtils.SafeReleaseComObject(fields, "QWDataFields");
                }
            }
        }
        
        /// <summary>
        /// Removes the summarization configuration, if present, from the current repository.
        /// Will also set the <see cref="IsDataLoaded"/> flag to false.
        /// </summary>
        public void RemoveSumBy()
        {
            EnsureNotDisposed();

            // Clearing SumBy and every result field's statistic changes the output schema, so
            // IsDataLoaded is reset and the next data access refreshes.
            _select.SumBy = 0;
            foreach (ResultFieldType resultField in _select.ResultField)
            {
                resultField.Statistic = 0;
                LegacyCOMUtils.SafeReleaseComObject(resultField, "ResultFieldType");
            }

            IsDataLoaded = false;
        }

        /// <summary>
        /// Get the underlying QWRepository. Useful for REXX scripting.
        /// </summary>
        /// <returns>The underlying QWRepository.</returns>
        /// <remarks>Does not wrap-- operates on the raw underlying COM component.</remarks>
        public QWRepository GetWrappedRepository()
        {
            EnsureNotDisposed();
            return _repository;
        }

        /// <summary>
        /// Gets the underlying QWselect. Useful for REXX scripting.
        /// </summary>
        /// <returns>The underlying QWselect.</returns>
        /// <remarks>Does not wrap-- operates on the raw underlying COM component.</remarks>
        public QWselect GetWrappedSelect()
        {
            EnsureNotDisposed();
            return _select;
        }

        /// <summary>
        /// Every public member calls this first; it logs before throwing ObjectDisposedException.
        /// </summary>
        private void EnsureNotDisposed()
        {
            if (_disposed)
            {
                _Logger.LogError("[{name}] Attempted to use disposed QWRepositoryWrapper.", nameof(EnsureNotDisposed));
                throw new ObjectDisposedException("QWRepositoryWrapper is already disposed");
            }
        }
        
        /// <summary>
        /// Initializes the QWselect IBusinessObject connection to the given file.
        /// </summary>
        /// <param name="filename">The file to open. Must be valid for the loaded QWAccess.</param>
        public void Initialize(string filename)
        {
            new ExecutionTimer(_TimingLogger, nameof(Initialize)).Using(
                (timer) =>
                {
                    // Null and empty file names are both rejected with ArgumentNullException.
                    if (string.IsNullOrEmpty(filename))
                        throw new ArgumentNullException(nameof(filename));
                    EnsureNotDisposed();
                    // Order matters: the cached connection and repository contents are cleared and
                    // IsDataLoaded reset before the new filename is set and QWselect
                    // re-initialized, so no stale data survives a failed open.
                    Connection = null;
                    _repository.Clear();
                    IsDataLoaded = false;
                    _select.DisplayPacifier = false;
                    _select.Filename = filename;
                    ((_QWselect)_select).Initialize(false);
                });
        }

        /// <summary>
        /// Gets all view names.
        /// </summary>
        public string[] GetApplicationViews()
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetApplicationViews)).Using(
                (timer) =>
                {
                    EnsureNotDisposed();
                    
                    if (Connection == null)
                        return Array.Empty<string>();
                        
                    return Connection.GetApplicationViewNames();
                });
        }

        /// <summary>
        /// Determines if a view of the given name exists.
        /// </summary>
        public bool ViewExists(string viewName)
        {
            return new ExecutionTimer(_TimingLogger, nameof(ViewExists)).Using(
                (timer) =>
                {
                    EnsureNotDisposed();
                    
                    if (Connection == null)
                        return false;
                        
                    return Connection.ViewExists(viewName);
                });
        }

        /// <summary>
        /// Requests that the underlying IBusinessObject load the specified application view.
        /// </summary>
        /// <param name="viewName">The name of the view to load.</param>
        public void LoadView(string viewName)
        {
            new ExecutionTimer(_TimingLogger, nameof(LoadView)).Using(
                (timer) =>
                {
                    EnsureNotDisposed();

                    if (string.IsNullOrWhiteSpace(viewName))
                    {
                        _Logger.LogWarning("[{name}] Attempted to load a view with a null or empty name.", nameof(LoadView));
                        return;
                    }

                    _select.LoadView(viewName);

                    // Loading a view only refreshes when data was already loaded; otherwise the
                    // next data access triggers the refresh.
                    if (IsDataLoaded)
                        Refresh();
                });
        }

        /// <summary>
        /// Requests that the underlying IBusinessObject load its "base" dataset. Usually called after an operation
        /// which may change the output schema (load, first-time summarize) to ensure the wrapper is aware of the new schema.
        /// </summary>
        public void LoadBaseDataset()
        {
            new ExecutionTimer(_TimingLogger, nameof(LoadBaseDataset)).Using(
                (timer) =>
                {
                    EnsureNotDisposed();
                    
                    // An empty view name asks QWselect for the base dataset.
                    _select.LoadView(string.Empty);

                    if (IsDataLoaded)
                        Refresh();
                });            
        }

        /// <summary>
        /// Requests that the underlying IBusinessObject refresh its data.
        /// </summary>
        public void Refresh()
        {
            new ExecutionTimer(_TimingLogger, nameof(Refresh)).Using(
                (timer) =>
                {
                    EnsureNotDisposed();
                    
                    ((_QWselect)_select).Refresh(_repository, false);
                    IsDataLoaded = true;                    
                });                
        }

        /// <summary>
        /// Determines if any rules in the opened dataset are range rules
        /// </summary>
        /// <returns>Whether the opened dataset contains *any* range rules</returns>
        public bool HasAnyRangeRules()
        {
            EnsureNotDisposed();
            
            if (!IsDataLoaded)
                Refresh();
                    
            var dataFields = _repository.Fields;
            try
            {
                for (int index = 1; index <= dataFields.Count; index++)
                {
                    var dataField = dataFields[index];
                    try
                    {
                        var rules = dataField.ActiveRules;
                        try
                        {
                            for (int ruleIndex = 1; ruleIndex <= rules.Count; ruleIndex++)
                            {
                                var nativeRule = rules[ruleIndex];
                                try
                                {
                                    // Returns on the first range rule found; the finally blocks
                                    // still release the rule, rule collection, field and field
                                    // collection on that early return.
                                    if (nativeRule.Zone.IsRangeRule())
                                        return true;
                                }
                                finally
                                {
                                    LegacyCOMUtils.SafeReleaseComObject(nativeRule, "QWRule");
                                }
                            }
                        }
                        finally
                        {
                            LegacyCOMUtils.SafeReleaseComObject(rules, "QWRules");
                        }
                    }
                    finally
                    {
                        LegacyCOMUtils.SafeReleaseComObject(dataField, "QWDataField");
                    }
                }

                return false;
            }
            finally
            {
                LegacyCOMUtils.SafeReleaseComObject(dataFields, "QWDataFields");
            }
        }

        /// <summary>
        /// Gets the maximum sized SPC window supported by currently loaded dataset
        /// </summary>
        public int GetMaxWindowSize()
        {
            EnsureNotDisposed();
            
            if (!IsDataLoaded)
                Refresh();
                    
            double maximumValue = 0;
            var dataFields = _repository.Fields;
            try
            {
                for (int index = 1; index <= dataFields.Count; index++)
                {
                    var dataField = dataFields[index];
                    try
                    {
                        var rules = dataField.ActiveRules;
                        try
                        {
                            for (int ruleIndex = 1; ruleIndex <= rules.Count; ruleIndex++)
                            {
                                var nativeRule = rules[ruleIndex];
                                try
                                {
                                    double currentValue = nativeRule.Max;
                                    if (currentValue > maximumValue)
                                        maximumValue = currentValue;
                                }
                                finally
                                {
                                    LegacyCOMUtils.SafeReleaseComObject(nativeRule, "QWRule");
                                }
                            }
                        }
                        finally
                        {
                            LegacyCOMUtils.SafeReleaseComObject(rules, "QWRules");
                        }
                    }
                    finally
                    {
                        LegacyCOMUtils.SafeReleaseComObject(dataField, "QWDataField");
                    }
                }
            }
            finally
            {
                LegacyCOMUtils.SafeReleaseComObject(dataFields, "QWDataFields");
            }

            // Rule window sizes are doubles; the largest is floored, e.g. 7.9 gives 7. With no
            // active rules the result is 0.
            return (int)Math.Floor(maximumValue);
        }

        /// <summary>
        /// Gets the rule identifiers with their 1-based indexed position in the repository rules collection
        /// </summary>
        public IReadOnlyDictionary<int, string> GetRuleIdentifiersWithPosition()
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetRuleIdentifiersWithPosition)).Using(
                (timer) =>
                {
                    EnsureNotDisposed();
                    
                    if (!IsDataLoaded)
                        Refresh();
                    
                    var results = new Dictionary<int, string>();
                    var rules = _repository.Rules;
                    for (int ruleIndex = 1; ruleIndex <= rules.Count; ruleIndex++)
                    {
                        var nativeRule = rules[ruleIndex];
                        // Keys are the 1-based positions in the repository rules collection.
                        results.Add(ruleIndex, nativeRule.Name);
                    }

                    LegacyCOMUtils.SafeReleaseComObject(rules, "QWRules");
                    return results;
                });
        }

        /// <summary>
        /// Calculates statistics for the currently loaded dataset.
        /// </summary>
        /// <param name="forceCalculation">Whether to force a recalculation of statistics</param>
        /// <param name="selectionIndex">Index of the selection</param>
        public void CalcStatistics(bool forceCalculation = false, int selectionIndex = TIBSELECTION_FOR_RULES_CALCULATION)
        {
            new ExecutionTimer(_TimingLogger, nameof(CalcStatistics)).Using(
                (timer) =>
                {
                    EnsureNotDisposed();
                    
                    if (!IsDataLoaded)
                        Refresh();
                    
                    var dataFields = _repository.Fields;
                    // Field and selection indexes are narrowed to short for the COM call, so
                    // values above short.MaxValue would wrap.
                    for (int index = 1; index <= dataFields.Count; index++)
                    {
                        var dataField = dataFields[index];
                        var selections = dataField.Selections;
                        var selection = selections[selectionIndex];
                        // Without forceCalculation only fields whose statistics are marked invalid
                        // are recalculated.
                        if (forceCalculation || selection.Statistics.StatsInvalid)
                            _repository.CalcStatistics((short)index, (short)selectionIndex);
                        
                        LegacyCOMUtils.SafeReleaseComObject(selection, "QWSelection");
                        LegacyCOMUtils.SafeReleaseComObject(dataField, "QWDataField");
                        LegacyCOMUtils.SafeReleaseComObject(selections, "QWSelections");
                    }
                    
                    LegacyCOMUtils.SafeReleaseComObject(dataFields, "QWDataFields");                    
                });

        }

        /// <summary>
        /// Gets any rule violations of <see cref="CalcStatistics"/>.
        /// </summary>
        /// <param name="recordIndex">Optional record index to run specific statistics for</param>
        /// <returns>An array of rule violations, if any are encountered.</returns>
        public QWRuleViolationWrapper[] GetCalculatedRuleViolations(int recordIndex = 0)
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetCalculatedRuleViolations)).Using(
                (timer) =>
                {
                    EnsureNotDisposed();
                    
                    // Preserve current position before moving repository pointer
                    int originalPosition = CurrentRecordPosition;
                    
                    // HACK!  Modify TIB selection end index to the intended spot so the rules are calculated up to the requested record
                    int originalEndIndex = _repository.TibSelections[TIBSELECTION_FOR_RULES_CALCULATION].EndIndex;
                    int originalStartIndex = _repository.TibSelections[TIBSELECTION_FOR_RULES_CALCULATION].StartIndex;
                    try
                    {
                        var calculatedViolations = new List<QWRuleViolationWrapper>();

                        
                        // A record index of 0 or less leaves the selection untouched, so
                        // violations are calculated over the whole selection.
                        if (recordIndex > 0)
                        {
                            // Calculating statistics for a specific record so correct the TIB selection ending index
                            int adjustedTibIndex = Math.Min(Math.Max(recordIndex, originalStartIndex), originalEndIndex);
                            
                            if (adjustedTibIndex >= originalStartIndex && adjustedTibIndex <= originalEndIndex)
                                _repository.TibSelections[TIBSELECTION_FOR_RULES_CALCULATION].EndIndex = adjustedTibIndex;
                        }
                        
                        // Statistics must be recalculated after the end index moves, otherwise
                        // RuleViolation below reflects the previous range rather than the
                        // requested record.
                        CalcStatistics();
                        
                        // After clamping, the selection end index is the record the rules were
                        // evaluated up to, so its date/time becomes the violation's record key.
                        int recordCount = _repository.TibSelections[TIBSELECTION_FOR_RULES_CALCULATION].EndIndex;

                        DateTime? recordDateTime = null;

                        // If the date/time cannot be read, LogSheetRecordKey is left null rather
                        // than failing the whole call.
                        if (TryGetRecordDateTimeAtPosition(recordCount, out var theDateTime))
                        {
                            recordDateTime = theDateTime;
                        }

                        var dataFields = _repository.Fields;
                        foreach (QWDataField field in dataFields)
                        {
                            var repoField = field.ToQWDataFieldWrapper();
                            var selections = field.Selections;
                            QWSelection selection = selections[TIBSELECTION_FOR_RULES_CALCULATION];
                            QWRule selectionRule = selection.RuleViolation;

                            // Only one violation is kept per view and variable; fields whose
                            // selection reports no violated rule are skipped.
                            if (selectionRule != null &&
                                !calculatedViolations.Any(
                                    rv => rv.ViewName == CurrentViewName && rv.VariableNo == field.VariableNo))
                            {
                                var violation = new QWRuleViolationWrapper
                                {
                                    VariableNo = field.VariableNo,
                                    RuleName = selectionRule.Name,
                                    ViewName = CurrentViewName,
                                    LogSheetRecordKey = recordDateTime,
                                    Limits = repoField.Limits,
                                    LastValue =
                                        GetFormattedStatisticValue(
                                            field.Index /*Use field Index here, not VariableNo (different meaning)*/,
                                            33,
                                            TIBSELECTION_FOR_RULES_CALCULATION),
                                    Zone = selectionRule.Zone,
                                    MinWindowSize = (int)Math.Floor(selectionRule.Min),
                                    MaxWindowSize = (int)Math.Floor(selectionRule.Max)
                                };
                            
                                calculatedViolations.Add(violation);
                                LegacyCOMUtils.SafeReleaseComObject(selectionRule, "QWRule");
                                LegacyCOMUtils.SafeReleaseComObject(selection, "QWSelection");
                                LegacyCOMUtils.SafeReleaseComObject(selections, "QWSelections");
                            }
                        }

                        LegacyCOMUtils.SafeReleaseComObject(dataFields, "QWDataFields");
                        return calculatedViolations.ToArray();
                    }
                    finally
                    {
                        // Restore the tib selection index to the original start/end indexes so we can continue working on the full data set.
                        _repository.TibSelections[TIBSELECTION_FOR_RULES_CALCULATION].EndIndex = originalEndIndex;
                        _repository.TibSelections[TIBSELECTION_FOR_RULES_CALCULATION].StartIndex = originalStartIndex;
                        CurrentRecordPosition = originalPosition; // This seems to be needed to restore the position
                    }
                });
        }

        /// <summary>
        /// Gets a numeric statistic after calculating statistics <see cref="CalcStatistics"/> (used for SumBy and other statistics).
        /// </summary>
        /// <param name="variableNo">The variable ID to get statistics for.</param>
        /// <param name="statType">The type of statistic to retrieve.</param>
        /// <param name="selectionIndex">The index of the selection</param>
        /// <returns>Numeric statistic value like Average, Min, Max, etc (or null if the value is empty or is not valid)</returns>
        public double? GetNumericStatisticValue(int variableNo, int statType, int selectionIndex = TIBSELECTION_FOR_RULES_CALCULATION)
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetNumericStatisticValue)).Using(
                (timer) =>
                {
                    return GetStatisticValueCore(variableNo, statType, selectionIndex, false, null) as double?;
                });
        }
        /// <summary>
        /// Gets a formatted statistic value as a string after calculating statistics (used for SumBy and other statistics).
        /// </summary>
        /// <param name="variableNo">The variable ID to get statistics for.</param>
        /// <param name="statType">The type of statistic to retrieve.</param>
        /// <param name="selectionIndex">The index of the selection</param>
        /// <returns>Formatted statistic value like Average, Min, Max, etc (or an empty string if the value is empty or is not valid)</returns>
        public string GetFormattedStatisticValue(int variableNo, int statType, int selectionIndex = TIBSELECTION_FOR_RULES_CALCULATION)
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetFormattedStatisticValue)).Using(
                (timer) =>
                {
                    return Convert.ToString(GetStatisticValueCore(variableNo, statType, selectionIndex, true, string.Empty)) ?? string.Empty;
                });
        }

        /// <summary>
        /// Returns the statistic for the field whose Index equals variableNo, recalculating only
        /// when its statistics are marked invalid; an undefined statistic type or no matching field
        /// yields defaultValue.
        /// </summary>
        private object GetStatisticValueCore(int variableNo, int statType, int selectionIndex, bool formatted, object defaultValue)
        {
            EnsureNotDisposed();

            if (!Enum.IsDefined(typeof(qwDataStatTypeConstants), statType))
                return defaultValue;

            if (!IsDataLoaded)
                Refresh();

            qwDataStatTypeConstants statistic = (qwDataStatTypeConstants)statType;

            var dataFields = _repository.Fields;
            try
            {
                for (int index = 1; index <= dataFields.Count; index++)
                {
                    var dataField = dataFields[index];
                    var selections = dataField.Selections;
                    var selection = selections[selectionIndex];

                    try
                    {
                        // The selection and field are released in the finally block even on this
                        // continue, so every iteration releases what it fetched.
                        if (dataField.Index != variableNo)
                            continue;

                        if (selection.Statistics.StatsInvalid)
                            _repository.CalcStatistics((short)index, (short)selectionIndex);

                        var stat = selection.Statistics[statistic];
                        return formatted ? stat.FormattedValue : stat.Value;
                    }
                    finally
                    {
                        LegacyCOMUtils.SafeReleaseComObject(selection, "QWSelection");
                        LegacyCOMUtils.SafeReleaseComObject(selections, "QWSelections");
                        LegacyCOMUtils.SafeReleaseComObject(dataField, "QWDataField");
                    }
                }
            }
            finally
            {
                LegacyCOMUtils.SafeReleaseComObject(dataFields, "QWDataFields");
            }

            return defaultValue;
        }

        /// <summary>
        /// Gets metadata object for the active ResultField COM object, which provides access to underlying
        /// variable data in applications. This is *not* the underlying variable data itself!
        /// </summary>
        /// <returns>ResultField objects for the loaded application, adapted to a wrapper</returns>
        /// <remarks>
        /// This retrieval of the raw QW Application variable data isn't usually needed outside specialized applications
        /// as the <see cref="GetRepositoryVariables"/> provides all the information that a library consumer needs and
        /// will work with any QW application type, not just Log Sheets.
        /// </remarks>
        public QWDataFieldWrapper[] GetRawApplicationVariables()
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetRawApplicationVariables)).Using(
                (timer) =>
                {
                
                    EnsureNotDisposed();
                    if (Connection != null)
                        return Connection.GetVariables();
                    return Array.Empty<QWDataFieldWrapper>();
                });
        }

        /// <summary>
        /// Gets the columns configured on the current view as returned from the QW repository
        /// </summary>
        public QWDataFieldWrapper[] GetRawViewVariables()
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetRawViewVariables)).Using(
                (timer) =>
                {
                    EnsureNotDisposed();

                    var results = new List<QWDataFieldWrapper>();
                    var resultFields = _select.ResultField;
                    int count = 0;

                    foreach (ResultFieldType field in resultFields)
                    {
                        count++;
                        results.Add(field.ToQWDataFieldWrapper(count));
                        LegacyCOMUtils.SafeReleaseComObject(field, "ResultFieldType");
                    }

                    return results.ToArray();
                });
        }

        /// <summary>
        /// Gets data fields from the loaded repository.
        /// </summary>
        public QWDataFieldWrapper[] GetRepositoryVariables()
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetRepositoryVariables)).Using(
                (timer) =>
                {
                    EnsureNotDisposed();

                    if (!IsDataLoaded)
                        Refresh();

                    var results = new List<QWDataFieldWrapper>();
                    foreach (QWDataField field in _repository.Fields)
                    {
                        results.Add(field.ToQWDataFieldWrapper());
                        LegacyCOMUtils.SafeReleaseComObject(field, "QWDataField");
                    }

                    return results.ToArray();
                });
        }

        /// <summary>
        /// Gets a specific repository variable by position/index
        /// </summary>
        public QWDataFieldWrapper GetRepositoryVariable(int position)
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetRepositoryVariable)).Using(
                (timer) =>
                {
                    EnsureNotDisposed();

                    if (!IsDataLoaded)
                        Refresh();

                    foreach (QWDataField field in _repository.Fields)
                    {
                        var wrapper = field.ToQWDataFieldWrapper();
                        LegacyCOMUtils.SafeReleaseComObject(field, "QWDataField");
                        // The match is made on VariableNo rather than on collection order; null is
                        // returned when no field matches.
                        if (wrapper.VariableNo == position)
                        {
                            return wrapper;
                        }
                    }
                    return null;
                });
        }

        /// <summary>
        /// Gets a previously entered value for a "Choice" type variable, formatted.
        /// </summary>
        /// <param name="variableNo"></param>
        /// <param name="startPosition">Optional position to start looking at</param>
        /// <returns>A previously entered value for the specified variable, if found.</returns>
        public string GetPreviousFormattedValueForVariable(int variableNo, int? startPosition = null)
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetPreviousFormattedValueForVariable)).Using(
                (timer) =>
                {
                    EnsureNotDisposed();

                    if (!IsDataLoaded)
                        Refresh();

                    if (startPosition != null)
                    {
                        // Positions are 1-based, so a start below 1 has no earlier records to
                        // search.
                        if (startPosition < 1)
                            return string.Empty;

                        // A start beyond the last record is clamped to RecordCount; the loop then
                        // first reads RecordCount - 1, so the last record itself is not examined.
                        if (startPosition.Value > _repository.RecordCount)
                            startPosition = _repository.RecordCount;
                    }
                    else
                    {
                        startPosition = CurrentRecordPosition;
                    }

                    string result = string.Empty;

                    // Walks backwards from the position before the start, skipping records whose
                    // formatted value is blank, and returns an empty string once position 1 has
                    // been passed.
                    do
                    {
                        startPosition = startPosition - 1;

                        if (startPosition < 1)
                            return string.Empty;

                        result = _repository.GetFormattedData(startPosition.Value, variableNo);
                    } while (string.IsNullOrWhiteSpace(result));

                    return result;
                });
        }

        /// <summary>
        /// Gets the formatted value for the configured variable position at the specified indexed position
        /// </summary>
        public string GetFormattedValueForVariableAtPosition(int position, int variableNo)
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetFormattedValueForVariableAtPosition)).Using(
                (timer) =>
                {
                    EnsureNotDisposed();

                    if (!IsDataLoaded)
                        Refresh();

                    return _repository.GetFormattedData(position, variableNo);
                });
        }

        /// <summary>
        /// Gets a raw unformatted value for a given application variable at the current record position
        /// </summary>
        public string GetApplicationValue(int applicationVariableNo)
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetApplicationValue)).Using(
                (timer) =>
                {
                    EnsureNotDisposed();

                    // Connection is dereferenced without a null check, so a report must be
                    // initialized; the application pointer is moved to the current repository
                    // record before reading.
                    if (!Connection.SetRecordPointer(CurrentApplicationRecordPosition))
                        throw new InvalidOperationException("Failed to set record pointer.");

                    return Connection.GetValue(applicationVariableNo);
                });
        }

        /// <summary>
        /// Gets raw and unformatted application values using the configured log sheet record pointer
        /// </summary>
        public IReadOnlyDictionary<int, string> GetApplicationRecordValues()
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetApplicationRecordValues)).Using(
                (timer) =>
                {
                    EnsureNotDisposed();

                    if (!Connection.SetRecordPointer(CurrentApplicationRecordPosition))
                        throw new InvalidOperationException("Failed to set record pointer.");

                    return Connection.GetValues();
                });
        }

        /// <summary>
        /// Gets variable values indexed by variable number from the loaded report for the first record.
        /// Values are formatted according to set Date/Time formats as applicable.
        /// </summary>
        public IReadOnlyDictionary<int, string> GetFirstRecord()
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetFirstRecord)).Using(
                (timer) =>
                {
                    EnsureNotDisposed();
                    
                    // Position 1 is the first record because positions are 1-based.
                    return GetRecordAtPositionUsingKey(1, field => field.VariableNo);
                });
        }

        /// <summary>
        /// Gets variable values indexed by application variable number from the loaded report for the first record.
        /// Values are formatted according to set Date/Time formats as applicable.
        /// </summary>
        public IReadOnlyDictionary<int, string> GetFirstRecordByApplicationVariableNo()
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetFirstRecordByApplicationVariableNo)).Using(
                (timer) =>
                {

                    EnsureNotDisposed();
                    return GetRecordAtPositionUsingKey(1, field => field.ApplicationVariableNo);
                });
        }

        /// <summary>
        /// Gets variable values indexed by variable number from the loaded report for the last record.
        /// Values are formatted according to set Date/Time formats as applicable.
        /// </summary>
        public IReadOnlyDictionary<int, string> GetLastRecord()
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetLastRecord)).Using(
                (timer) =>
                {

                    EnsureNotDisposed();
                    // With an empty repository RecordCount is 0, which is not a valid 1-based
                    // position.
                    return GetRecordAtPositionUsingKey(_repository.RecordCount, field => field.VariableNo);
                });
        }

        /// <summary>
        /// Gets variable values indexed by application variable number from the loaded report for the last record.
        /// Values are formatted according to set Date/Time formats as applicable.
        /// </summary>
        public IReadOnlyDictionary<int, string> GetLastRecordByApplicationVariableNo()
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetLastRecordByApplicationVariableNo)).Using(
                (timer) =>
                {

                    EnsureNotDisposed();
                    return GetRecordAtPositionUsingKey(_repository.RecordCount, field => field.ApplicationVariableNo);
                });
        }

        /// <summary>
        /// Gets variable values indexed by variable number from the loaded report for the current record position.
        /// Values are formatted according to set Date/Time formats as applicable.
        /// </summary>
        public IReadOnlyDictionary<int, string> GetRecord()
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetRecord)).Using(
                (timer) =>
                {
                
                    EnsureNotDisposed();
                    return GetRecordAtPositionUsingKey(CurrentRecordPosition, field => field.VariableNo);
                });
        }

        /// <summary>
        /// Gets variable values indexed by variable number from the loaded report at the specified position.
        /// Values are formatted according to set Date/Time formats as applicable.
        /// </summary>
        public IReadOnlyDictionary<int, string> GetRecordAtPosition(int position)
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetRecordAtPosition)).Using(
                (timer) =>
                {
                    EnsureNotDisposed();
                    return GetRecordAtPositionUsingKey(position, field => field.VariableNo);
                });
        }

        /// <summary>
        /// Gets variable values indexed by application variable number from the
        /// loaded report at the specified position.
        /// Values are formatted according to set Date/Time formats as applicable.
        /// </summary>
        public IReadOnlyDictionary<int, string> GetRecordAtPositionByApplicationVariableNo(int position)
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetRecordAtPositionByApplicationVariableNo)).Using(
                (timer) =>
                {
                    EnsureNotDisposed();
                    return GetRecordAtPositionUsingKey(position, field => field.ApplicationVariableNo);
                });
        }

        /// <summary>
        /// Gets formatted variable values at the specified position indexed with the supplied key selector function.
        /// </summary>
        private IReadOnlyDictionary<int, string> GetRecordAtPositionUsingKey(
            int position,
            Func<QWDataFieldWrapper, int> keySelector)
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetRecordAtPositionUsingKey)).Using(
                (timer) =>
                {
                    EnsureNotDisposed();
                    
                    if (!IsDataLoaded)
                        Refresh();

                    var results = new Dictionary<int, string>();
                    var dataFields = GetRepositoryVariables();
                    
                    int count = 0;
                    foreach (var field in dataFields)
                    {
                        // GetFormattedData is addressed by 1-based field order, while the
                        // dictionary key comes from the selector; when two fields map to the same
                        // key only the first field's value is kept.
                        count++;
                        int key = keySelector(field);
                        
                        if (!results.ContainsKey(key))
                            results.Add(key, _repository.GetFormattedData(position, count));
                    }

                    // Reading a record moves the repository pointer to that position as a side
                    // effect, so CurrentRecordPosition and CurrentApplicationRecordPosition follow
                    // the last record read.
                    CurrentRecordPosition = position;
                    return results;
                });
        }

        public bool TryGetRecordDateTimeAtPosition(int position, out DateTime recordDateTime)
        {
            EnsureNotDisposed();
            return QWFileExtensions.TryGetRecordDateTimeAtPosition(this, position, out recordDateTime);
        }

        /// <summary>
        /// Binary search over 1-based record positions that assumes records are sorted ascending by
        /// date/time; only an exact match counts as found, and an empty repository returns false at
        /// once.
        /// </summary>
        public bool TryFindRecordPositionByDateTimeSorted(DateTime target, out int foundRecordPosition)
        {
            foundRecordPosition = 0;

            int low = 1;
            int high = _repository.RecordCount;

            while (low <= high)
            {
                // Written as low + (high - low) / 2 so the midpoint cannot overflow int for large
                // positions; for low 1 and high 10 it gives 5.
                int mid = low + (high - low) / 2;
                if (!this.TryGetRecordDateTimeAtPosition(mid, out DateTime midDate))
                {
                    // If the date at mid can't be read, linear scan
                    foundRecordPosition = LinearScan(target, low, high);
                    return foundRecordPosition > 0;
                }

                int comparison = midDate.CompareTo(target);
                if (comparison == 0)
                {
                    foundRecordPosition = mid;
                    return true;
                }
                else if (comparison < 0)
                {
                    low = mid + 1;
                }
                else
                {
                    high = mid - 1;
                }
            }
            return false;
        }

        /// <summary>
        /// Returns the first position in startRow..endRow whose date/time equals the target
        /// exactly, or 0 when none does; 0 is never a valid position because positions are 1-based.
        /// </summary>
        private int LinearScan(DateTime target, int startRow, int endRow)
        {
            for (int row = startRow; row <= endRow; row++)
            {
                if (this.TryGetRecordDateTimeAtPosition(row, out DateTime currentDate) && currentDate == target)
                {
                    return row;
                }
            }
            return 0;
        }

        /// <summary>
        /// Gets statistics for the underlying repository if it is loaded; otherwise
        /// the empty results is returned.
        /// </summary>
        /// <returns>An array of statistics</returns>
        public QWStatisticWrapper[] GetReportStatistics()
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetReportStatistics)).Using(
                (timer) =>
                {
                    EnsureNotDisposed();

                    var results = new List<QWStatisticWrapper>();
                    var mapper = new QWStatisticMapper();

                    foreach (QWStatProp native in _repository.StatProps)
                    {
                        results.Add(mapper.MapFromStatistic(native));
                        LegacyCOMUtils.SafeReleaseComObject(native, "QWStatProp");
                    }

                    return results.ToArray();
                });
        }

        /// <summary>
        /// Dispose existing resources
        /// </summary>
        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Dispose existing resources
        /// </summary>
        /// <param name="disposing">Whether to release resources</param>
        public void Dispose(bool disposing)
        {
            if (_disposed)
                return;

            if (disposing)
            {
                if (_select != null && !_selectIsWrapped)
                {
                    LegacyCOMUtils.SafeFinalReleaseComObject(_select.QWaccess, "Connection");
                    _select.ReleaseObject();
                    LegacyCOMUtils.SafeFinalReleaseComObject(_select, "QWselect");
                }

                _select = null;
                _connection = null;

                if (_repository != null && !_repositoryIsWrapped)
                {
                    _repository.Clear();
                    LegacyCOMUtils.SafeFinalReleaseComObject(_repository, "QWRepository");
                }
                _repository = null;
            }

            // Set even when disposing is false, so later calls throw ObjectDisposedException and a
            // second Dispose does nothing.
            _disposed = true;
        }
    }
}
