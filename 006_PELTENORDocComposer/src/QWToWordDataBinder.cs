/*
 * Fills the mail-merge fields of a Word document from application data and, where needed, from a
 * repository opened on that data's file. BindData first reads the document's merge field names.
 * LoadApplicationDataIfNeeded then opens the repository and caches values on the application data
 * object. The Bind methods turn those cached values, plus prompts, text and machine facts, into
 * field-name/value pairs. The mail merge runs once over all pairs. During the merge, a STYLE token
 * on a field recolours its text or table cell. Cell colours inside IF fields are applied later,
 * through tag strings searched for after the merge.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using PELTENOR.Data;
using PELTENOR.Logging;
using PELTENOR.Shared;
using PELTENOR.LegacyCOM.Interop;
using PELTENOR.LegacyCOM.Interop.QWRep60;
using Syncfusion.DocIO;
using Syncfusion.DocIO.DLS;

namespace PELTENOR.DocComposer
{
    public class QWToWordDataBinder
    {
        /// <summary>
        /// Times each binding step; every ExecutionTimer in this class reports through it.
        /// </summary>
        private readonly QWLogger _TimingLogger = new QWLogger(typeof(QWToWordDataBinder), true);

        /// <summary>
        /// Splits a merge field name such as VALUE[...] into its bracketed tokens; every processing
        /// and binding step relies on it.
        /// </summary>
        private readonly QWTokenExtractor _fieldTokenExtractor = new QWTokenExtractor();

        /// <summary>
        /// Holds both the inputs (file, view, identifier) and the caches filled from the repository
        /// (Variables, Statistics, ViewFilters, Prompts, record dates), so a later BindData call
        /// reuses them.
        /// </summary>
        private readonly QWApplicationData _data;
        private readonly WordDocument _document;

        /// <summary>
        /// Maps each tag text inserted into an IF field's result to the style whose cell colour
        /// must be applied once the tag appears in the finished document.
        /// </summary>
        private readonly Dictionary<string, MergeFieldStyle> _pendingStyles = new Dictionary<string, MergeFieldStyle>();

        /// <summary>
        /// Set by BindData from the document before any other step reads it; the Bind and Process
        /// methods assume it is not null.
        /// </summary>
        private string[] _mergeFieldNames;
        /// <summary>
        /// Field name to merge text. The keys and values are passed to Execute as two arrays, which
        /// works because a Dictionary enumerates Keys and Values in the same order.
        /// </summary>
        private Dictionary<string, string> _mergeValues;
        /// <summary>
        /// The repository rows are cached for the binder's lifetime, so a second BindData call does
        /// not read them again.
        /// </summary>
        private IReadOnlyDictionary<int, string> _firstRecord;
        private IReadOnlyDictionary<int, string> _lastRecord;
        /// <summary>
        /// Stays null when no repository was opened; BindVariableFields and BindStatisticsFields
        /// then get no MaxLength and format without a width.
        /// </summary>
        private IReadOnlyDictionary<string, QWDataFieldWrapper> _variables;

        /// <summary>
        /// If either argument is null, BindData returns without doing anything.
        /// </summary>
        public QWToWordDataBinder(QWApplicationData data, WordDocument document)
        {
            _data = data;
            _document = document;
        }

        /// <summary>
        /// Fetches the first record at most once; ProcessSystemField reads key 1 of it as the date
        /// and key 2 as the time.
        /// </summary>
        private IReadOnlyDictionary<int, string> GetFirstRecord(QWRepositoryWrapper repository)
        {
            if (_firstRecord == null)
            {
                _firstRecord = repository.GetFirstRecord();
            }

            return _firstRecord;
        }

        /// <summary>
        /// Fetches the last record at most once. ProcessValueField reads its values by VariableNo,
        /// and ProcessSystemField reads keys 1 and 2 of it as date and time.
        /// </summary>
        private IReadOnlyDictionary<int, string> GetLastRecord(QWRepositoryWrapper repository)
        {
            if (_lastRecord == null)
            {
                _lastRecord = repository.GetLastRecord();
            }

            return _lastRecord;
        }

        private IReadOnlyDictionary<string, QWDataFieldWrapper> GetVariables(QWRepositoryWrapper repository)
        {
            if (_variables == null)
            {
                // The lookup ignores case, so tokens match variables regardless of casing; two
                // variable names differing only in case make ToDictionary throw.
                _variables = repository.GetRepositoryVariables().ToDictionary(v => v.Name, v => v, StringComparer.OrdinalIgnoreCase);
            }

            return _variables;
        }

        /// <summary>
        /// Runs the whole merge. Repository data must be loaded before the Bind steps, because they
        /// only read what LoadApplicationDataIfNeeded cached on _data. Each Bind step skips names
        /// already present, so the first step to claim a field wins.
        /// </summary>
        public void BindData()
        {
            new ExecutionTimer(_TimingLogger, "BindData").Using(logger =>
           {
               if (_data == null || _document == null)
               {
                   return;
               }

               // Rebuilt on every call so values from an earlier merge are never executed again.
               _mergeValues = new Dictionary<string, string>();

               _mergeFieldNames = _document.MailMerge.GetMergeFieldNames();

               LoadApplicationDataIfNeeded();

               // Prompts run first, so any dialogs appear before the other fields are bound.
               BindPromptFields();
               BindSystemFields();
               BindTextFields();
               BindVariableFields();
               BindStatisticsFields();
               BindViewFilterFields();

               // With nothing to bind, the document is left untouched, including its IF fields.
               if (_mergeValues.Count > 0)
               {
                   // The handler is attached before Execute so STYLE tokens are applied while each
                   // field is merged.
                   _document.MailMerge.MergeField += MailMerge_MergeField;
                   _document.MailMerge.Execute(_mergeValues.Keys.ToArray(), _mergeValues.Values.ToArray());
                   // Updating fields lets IF fields evaluate against the merged values before they
                   // are unlinked.
                   _document.UpdateDocumentFields();

                   foreach (Entity entity in _document.FindAllItemsByProperty(EntityType.Field, null, null) ?? new List<Entity>())
                   {
                       // Unlinking replaces each IF field with its result, so tag text inside it
                       // becomes plain text that ProcessPendingStyles can find.
                       if (entity is WField field && field.FieldType == FieldType.FieldIf)
                       {
                           field.Unlink();
                       }
                   }

                   // Must run after the IF fields are unlinked, otherwise the tags are still
                   // inside field results.
                   ProcessPendingStyles();
               }
           });
        }

        /// <summary>
        /// For each pending tag, finds its text in the document, climbs the owner chain from the
        /// paragraph to the enclosing table cell, and colours that cell. It then removes the tag
        /// and searches again until the tag is gone.
        /// </summary>
        private void ProcessPendingStyles()
        {
            if (_pendingStyles.Count < 1)
            {
                return;
            }

            foreach (KeyValuePair<string, MergeFieldStyle> pendingStyle in _pendingStyles)
            {
                if (pendingStyle.Value.CellBackgroundColor.HasValue)
                {
                    TextSelection selection = _document.Find(pendingStyle.Key, true, false);

                    while (selection != null)
                    {
                        // A cell may hold the paragraph through several levels of owners, so the
                        // loop climbs until it reaches a WTableCell or runs out of owners.
                        Entity current = selection.GetAsOneRange()?.OwnerParagraph;
                        WTableCell cell = null;

                        while (current != null && cell == null)
                        {
                            if (current is WTableCell tableCell)
                            {
                                cell = tableCell;
                                break;
                            }

                            current = current?.Owner;
                        }

                        if (cell != null)
                        {
                            cell.CellFormat.BackColor = pendingStyle.Value.CellBackgroundColor.Value;
                        }

                        // Removing the tag is what ends the loop; without it, Find would keep
                        // returning the same text.
                        _document.Replace(pendingStyle.Key, string.Empty, true, false);
                        selection = _document.Find(pendingStyle.Key, true, false);
                    }
                }
            }

            // Clearing also restarts tag numbering at 1 for the next merge.
            _pendingStyles.Clear();
        }

        /// <summary>
        /// Called by Syncfusion once per merged field. Only a trailing token that begins with
        /// "STYLE " has any effect; fields without tokens are merged as they are.
        /// </summary>
        private void MailMerge_MergeField(object sender, MergeFieldEventArgs args)
        {
            List<string> tokens = _fieldTokenExtractor.ExtractTokens(args.FieldName);

            if (tokens.Count == 0)
            {
                return;
            }

            string lastToken = tokens.LastOrDefault();

            if (lastToken != null && lastToken.StartsWith("STYLE ", StringComparison.OrdinalIgnoreCase))
            {
                HandleStyleOnMergeField(args, lastToken.Substring("STYLE ".Length));
            }
        }

        /// <summary>
        /// Applies each style property only if the style string set it, so unspecified properties
        /// keep the template's formatting.
        /// </summary>
        private void HandleStyleOnMergeField(MergeFieldEventArgs args, string styleTokens)
        {
            if (string.IsNullOrEmpty(styleTokens))
            {
                return;
            }

            MergeFieldStyle mergeFieldStyle = MergeFieldStyle.FromStylesString(styleTokens);

            // A named style is looked up in the document variable STYLE_<name>. If that variable
            // is missing, the field gets no styling at all, not even the properties given
            // directly.
            if (!string.IsNullOrEmpty(mergeFieldStyle.NamedStyle))
            {
                string namedStyleValue = _document.Variables["STYLE_" + mergeFieldStyle.NamedStyle];

                if (namedStyleValue == null)
                {
                    return;
                }

                // The named style replaces the parsed one entirely, rather than being merged with
                // it.
                mergeFieldStyle = MergeFieldStyle.FromStylesString(namedStyleValue);
            }

            if (mergeFieldStyle.TextColor.HasValue)
            {
                args.TextRange.CharacterFormat.TextColor = mergeFieldStyle.TextColor.Value;
            }

            if (mergeFieldStyle.BackgroundColor.HasValue)
            {
                args.TextRange.CharacterFormat.TextBackgroundColor = mergeFieldStyle.BackgroundColor.Value;
            }

            if (mergeFieldStyle.Bold.HasValue)
            {
                args.TextRange.CharacterFormat.Bold = mergeFieldStyle.Bold.Value;
            }

            if (mergeFieldStyle.Italic.HasValue)
            {
                args.TextRange.CharacterFormat.Italic = mergeFieldStyle.Italic.Value;
            }

            if (mergeFieldStyle.Underline.HasValue)
            {
                args.TextRange.CharacterFormat.UnderlineStyle = mergeFieldStyle.Underline.Value ? UnderlineStyle.Single : UnderlineStyle.None;
            }

            if (mergeFieldStyle.CellBackgroundColor.HasValue)
            {
                // Only a field whose paragraph sits directly in a table cell can colour that cell.
                WTableCell tableCell = args.CurrentMergeField.OwnerParagraph?.Owner as WTableCell;

                if (tableCell != null)
                {
                    // Inside an IF field the cell that finally shows the text is not known yet, so
                    // a numbered tag is put in front of the value and the colour is applied after
                    // the merge.
                    if (IsInIFField(args.CurrentMergeField))
                    {
                        // Numbers come from the current count, so the first tag is
                        // "#__CELLSTYLE_1__#", the second "#__CELLSTYLE_2__#", and Add never meets
                        // a duplicate key before the dictionary is cleared.
                        string tag = $"#__CELLSTYLE_{_pendingStyles.Count + 1}__#";

                        args.Text = tag + (args.FieldValue?.ToString() ?? string.Empty);
                        _pendingStyles.Add(tag, mergeFieldStyle);
                    }
                    else
                    {
                        tableCell.CellFormat.BackColor = mergeFieldStyle.CellBackgroundColor.Value;
                    }
                }
            }
        }

        /// <summary>
        /// Walks backwards through the merge field's paragraph. If it reaches an IF field start
        /// before any field separator, the merge field lies in that IF field's code part. Fields in
        /// another paragraph, or not found in their paragraph, count as outside.
        /// </summary>
        private bool IsInIFField(IWMergeField mergeField)
        {
            if (mergeField == null)
            {
                return false;
            }

            WParagraph paragraph = (mergeField as IEntity)?.Owner as WParagraph;

            if (paragraph == null)
            {
                return false;
            }

            EntityCollection entities = paragraph.ChildEntities;
            int fieldIdx = paragraph.ChildEntities.IndexOf(mergeField);
            if (fieldIdx < 0)
            {
                return false;
            }

            for (int idx = fieldIdx - 1; idx >= 0; idx--)
            {
                if (entities[idx] is WFieldMark mark && mark.Type == FieldMarkType.FieldSeparator)
                {
                    return false;
                }

                if (entities[idx] is WField field && field.FieldType == FieldType.FieldIf)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Only these four kinds need repository data. PROMPT and TEXTFIELD names are left out, so
        /// a document with only those never opens the repository.
        /// </summary>
        private string[] GetMergeFieldsWithData()
        {
            return _mergeFieldNames.Where(field => field.StartsWith("SYSTEM[", StringComparison.OrdinalIgnoreCase) ||
                                                   field.StartsWith("VALUE[", StringComparison.OrdinalIgnoreCase) ||
                                                   field.StartsWith("STATISTIC[", StringComparison.OrdinalIgnoreCase) ||
                                                   field.StartsWith("VIEWFILTER[", StringComparison.OrdinalIgnoreCase)).ToArray();
        }

        /// <summary>
        /// Offers the field to each processor in turn and stops at the first one that claims it. A
        /// processor returns false only when the field is not of its kind; ProcessSystemField also
        /// returns false for tokens that need no repository.
        /// </summary>
        private void ProcessField(string fieldName, QWRepositoryWrapper repository)
        {
            List<Func<string, QWRepositoryWrapper, bool>> processors = new List<Func<string, QWRepositoryWrapper, bool>>
            {
                ProcessValueField,
                ProcessStatisticField,
                ProcessSystemField,
                ProcessViewFilterField
            };

            foreach (Func<string, QWRepositoryWrapper, bool> processor in processors)
            {
                if (processor.Invoke(fieldName, repository))
                {
                    return;
                }
            }
        }

        /// <summary>
        /// Caches the value of the applied filter whose position matches the first token. For
        /// example, token "1" takes the second entry of CurrentAppliedFilters. An index with no
        /// matching filter caches nothing, so the field later binds as empty.
        /// </summary>
        private bool ProcessViewFilterField(string field, QWRepositoryWrapper repository)
        {
            if (!field.StartsWith("VIEWFILTER[", StringComparison.InvariantCultureIgnoreCase))
            {
                return false;
            }

            List<string> tokens = _fieldTokenExtractor.ExtractTokens(field);

            if (tokens.Count < 1)
            {
                return true;
            }

            string indexToken = tokens[0];

            // A value already cached, from an earlier call or a duplicate field, is kept and the
            // repository is not read again.
            if (_data.ViewFilters.ContainsKey(indexToken))
            {
                return true;
            }

            QWFilterEntryWrapper[] appliedFilters = repository.CurrentAppliedFilters;

            for (int i = 0; i < appliedFilters.Length; i++)
            {
                QWFilterEntryWrapper filter = appliedFilters[i];

                if (i.ToString() == indexToken)
                {
                    _data.ViewFilters.Add(indexToken, filter.Value);

                    return true;
                }
            }

            return true;
        }

        private bool ProcessValueField(string field, QWRepositoryWrapper repository)
        {
            if (!field.StartsWith("VALUE[", StringComparison.InvariantCultureIgnoreCase) && field.EndsWith("]"))
            {
                return false;
            }

            List<string> tokens = _fieldTokenExtractor.ExtractTokens(field);

            if (tokens.Count < 1)
            {
                return true;
            }

            string valueToken = tokens[0];

            // Tokens cached earlier are not looked up again.
            if (_data.Variables.ContainsKey(valueToken))
            {
                return true;
            }

            IReadOnlyDictionary<int, string> lastRecord = GetLastRecord(repository);
            // The raw token is the cache key, but the variable is found by its decoded name.
            QWDataFieldWrapper qwField = GetVariables(repository).GetValueOrDefault(DocumentTokens.DecodeToken(valueToken));

            // An unknown variable caches nothing, and BindVariableFields then binds an empty
            // string.
            if (qwField != null)
            {
                // The value is the last record's entry at the variable's number, or empty if that
                // record has no such entry.
                _data.Variables.Add(valueToken, lastRecord.GetValueOrDefault(qwField.VariableNo, string.Empty));
            }

            return true;
        }

        /// <summary>
        /// The cache key is built from the decoded parts. For example, tokens AVG and Temp give
        /// "[AVG][Temp]"; a property lookup adds its property key, as in "[V_PROPERTY][Temp][Unit]".
        /// </summary>
        private static string GetStatisticToken(string statisticAbbreviation, string statisticFieldName, List<string> tokens)
        {
            string statisticToken = $"[{statisticAbbreviation}][{statisticFieldName}]";

            if (statisticAbbreviation.Equals("V_PROPERTY", StringComparison.InvariantCultureIgnoreCase) && tokens.Count > 2)
            {
                statisticToken += $"[{DocumentTokens.DecodeToken(tokens[2])}]";
            }

            return statisticToken;
        }

        /// <summary>
        /// Caches one QWStatisticValue per statistic key. The first token names the statistic, the
        /// second the variable, and for V_PROPERTY a third names a property of the variable. An
        /// unknown variable or statistic still stores an empty value, so later lookups find it.
        /// </summary>
        private bool ProcessStatisticField(string field, QWRepositoryWrapper repository)
        {
            if (!field.StartsWith("STATISTIC[", StringComparison.InvariantCultureIgnoreCase))
            {
                return false;
            }

            List<string> tokens = _fieldTokenExtractor.ExtractTokens(field);

            if (tokens.Count < 2)
            {
                return true;
            }

            string statisticAbbreviation = DocumentTokens.DecodeToken(tokens[0]);
            string statisticFieldName = DocumentTokens.DecodeToken(tokens[1]);

            // BindStatisticsFields builds the same key to read the value back.
            string statisticToken = GetStatisticToken(statisticAbbreviation, statisticFieldName, tokens);

            if (_data.Statistics.ContainsKey(statisticToken))
            {
                return true;
            }

            // Looked up by the decoded name, unlike ProcessValueField's cache key, which stays
            // encoded.
            QWDataFieldWrapper qwField = GetVariables(repository).GetValueOrDefault(statisticFieldName);

            if (qwField == null)
            {
                _data.Statistics.Add(statisticToken, new QWStatisticValue());

                return true;
            }

            string statisticValue = string.Empty;
            double? statisticNumeric = null;

            if (statisticAbbreviation.Equals("V_PROPERTY", StringComparison.InvariantCultureIgnoreCase) && tokens.Count > 2)
            {
                string keyName = DocumentTokens.DecodeToken(tokens[2]);
                // The property key is compared ignoring case; a missing key gives an empty string
                // because the default pair's Value is null.
                statisticValue = qwField.Properties.FirstOrDefault(kv => kv.Key.Equals(keyName, StringComparison.InvariantCultureIgnoreCase)).Value ?? string.Empty;
            }
            else
            {
                // The abbreviation selects a statistic type from the report's list; with no match
                // both the text and the number stay empty.
                QWStatisticWrapper qwStat = repository.GetReportStatistics().FirstOrDefault(s => s.Abbreviation.Equals(statisticAbbreviation, StringComparison.InvariantCultureIgnoreCase));

                if (qwStat != null)
                {
                    statisticValue = repository.GetFormattedStatisticValue(qwField.VariableNo, qwStat.StatType, 2);
                    statisticNumeric = repository.GetNumericStatisticValue(qwField.VariableNo, qwStat.StatType, 2);
                }
            }

            _data.Statistics.Add(statisticToken, new QWStatisticValue { FormattedValue = statisticValue, NumericValue = statisticNumeric });

            return true;
        }

        /// <summary>
        /// Reads the record dates and times and the title into _data only when they are empty.
        /// Other system tokens, such as DATE or USERNAME, need no repository and return false.
        /// </summary>
        private bool ProcessSystemField(string field, QWRepositoryWrapper repository)
        {
            if (!field.StartsWith("SYSTEM[", StringComparison.InvariantCultureIgnoreCase))
            {
                return false;
            }

            List<string> tokens = _fieldTokenExtractor.ExtractTokens(field);

            if (tokens.Count < 1)
            {
                return true;
            }

            switch (tokens[0].ToUpper())
            {
                case "QWFIRSTDATE":
                case "QWFIRSTTIME":
                    {
                        // Asking for either the date or the time fills both, since they come from
                        // the same cached first record.
                        if (string.IsNullOrEmpty(_data.FirstRecordDate))
                        {
                            IReadOnlyDictionary<int, string> firstRecord = GetFirstRecord(repository);
                            _data.FirstRecordDate = firstRecord.GetValueOrDefault(1, string.Empty);
                        }

                        if (string.IsNullOrEmpty(_data.FirstRecordTime))
                        {
                            IReadOnlyDictionary<int, string> firstRecord = GetFirstRecord(repository);
                            _data.FirstRecordTime = firstRecord.GetValueOrDefault(2, string.Empty);
                        }

                        break;
                    }
                case "QWLASTDATE":
                case "QWLASTTIME":
                    {
                        if (string.IsNullOrEmpty(_data.LastRecordDate))
                        {
                            IReadOnlyDictionary<int, string> lastRecord = GetLastRecord(repository);
                            _data.LastRecordDate = lastRecord.GetValueOrDefault(1, string.Empty);
                        }

                        if (string.IsNullOrEmpty(_data.LastRecordTime))
                        {
                            IReadOnlyDictionary<int, string> lastRecord = GetLastRecord(repository);
                            _data.LastRecordTime = lastRecord.GetValueOrDefault(2, string.Empty);
                        }
                        break;
                    }
                case "QWTITLE":
                    {
                        if (string.IsNullOrEmpty(_data.Title))
                        {
                            _data.Title = repository.Title;
                        }

                        break;
                    }
                default:
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Opens a repository only when the data has a file name and the document has at least one
        /// field of a kind that needs it. The repository is initialised on the file, the view is
        /// loaded and refreshed, and only then is each such field processed.
        /// </summary>
        private void LoadApplicationDataIfNeeded()
        {
            new ExecutionTimer(_TimingLogger, "LoadApplicationDataIfNeeded").Using(logger =>
            {
                if (_data == null)
                {
                    return;
                }

                if (string.IsNullOrEmpty(_data.FileName))
                {
                    return;
                }

                string[] fieldsWithData = GetMergeFieldsWithData();

                if (fieldsWithData.Length == 0)
                {
                    return;
                }

                using (QWRepositoryWrapper repository = new QWRepositoryWrapper())
                {
                    // Initialize, LoadView and Refresh run in this order before any record or
                    // statistic is read.
                    repository.Initialize(_data.FileName);
                    repository.LoadView(_data.ViewName);
                    repository.Refresh();

                    foreach (string field in fieldsWithData)
                    {
                        ProcessField(field, repository);
                    }
                }
            });
        }

        private void BindViewFilterFields()
        {
            new ExecutionTimer(_TimingLogger, "BindViewFilterFields").Using(logger =>
            {
                // Binds each view filter field to its cached filter value, or to an empty string
                // when none was cached.
                string[] viewFilterFields = _mergeFieldNames.Where(field => field.StartsWith("VIEWFILTER[", StringComparison.InvariantCultureIgnoreCase) && field.EndsWith("]")).ToArray();

                if (viewFilterFields.Length == 0)
                {
                    return;
                }

                foreach (string field in viewFilterFields)
                {
                    if (!_mergeValues.ContainsKey(field))
                    {
                        string indexToken = _fieldTokenExtractor.ExtractTokens(field)[0];
                        string value = string.Empty;

                        if (_data.ViewFilters.ContainsKey(indexToken))
                        {
                            value = _data.ViewFilters[indexToken];
                        }

                        _mergeValues.Add(field, value);
                    }
                }
            });
        }

        private void BindTextFields()
        {
            new ExecutionTimer(_TimingLogger, "BindTextFields").Using(logger =>
            {
                // The first token is the text itself, not a lookup key, and it is not decoded; a
                // FORMAT token may reshape it.
                string[] textFields = _mergeFieldNames.Where(field => field.StartsWith("TEXTFIELD[", StringComparison.InvariantCultureIgnoreCase) && field.EndsWith("]")).ToArray();

                if (textFields.Length == 0)
                {
                    return;
                }

                foreach (string field in textFields)
                {
                    if (!_mergeValues.ContainsKey(field))
                    {
                        List<string> tokens = _fieldTokenExtractor.ExtractTokens(field);
                        string textToken = tokens[0];
                        textToken = ApplyFieldFormat(tokens, textToken);

                        _mergeValues.Add(field, textToken);
                    }
                }
            });
        }

        private void BindSystemFields()
        {
            new ExecutionTimer(_TimingLogger, "BindSystemFields").Using(logger =>
           {
               // Builds values from the clock, the environment, the network and _data. An
               // unrecognised token binds as an empty string, after any FORMAT token is applied.
               string[] systemFields = _mergeFieldNames.Where(field => field.StartsWith("SYSTEM[", StringComparison.InvariantCultureIgnoreCase) && field.EndsWith("]")).ToArray();

               if (systemFields.Length == 0)
               {
                   return;
               }

               foreach (string field in systemFields)
               {
                   if (!_mergeValues.ContainsKey(field))
                   {
                       List<string> tokens = _fieldTokenExtractor.ExtractTokens(field);
                       string systemValueToken = tokens[0].ToUpper();
                       string value = string.Empty;

                       switch (systemValueToken)
                       {
                           case "DATE":
                               // Date and time are taken separately from DateTime.Now, so near
                               // midnight they can belong to different seconds or days.
                               value = DateTime.Now.ToString("yyyy-MM-dd");
                               break;
                           case "TIME":
                               value = DateTime.Now.ToString("HH:mm:ss");
                               break;
                           case "USERNAME":
                               value = Environment.UserName;
                               break;
                           case "COMPUTERNAME":
                               value = Environment.MachineName;
                               break;
                           case "IDENTIFIER":
                               value = _data.Identifier.ToString();
                               break;
                           case "IPV4ADDRESS":
                               value = GetIPV4Address();
                               break;
                           case "IPV6ADDRESS":
                               value = GetIPV6Address();
                               break;
                           case "QWFILENAME":
                               value = _data.FileName;
                               break;
                           case "QWVIEWNAME":
                               value = _data.ViewName;
                               break;
                           case "QWTITLE":
                               value = _data.Title;
                               break;
                           // These values come from the repository only if
                           // LoadApplicationDataIfNeeded ran; otherwise they are whatever _data
                           // already held.
                           case "QWFIRSTDATE":
                               value = _data.FirstRecordDate;
                               break;
                           case "QWFIRSTTIME":
                               value = _data.FirstRecordTime;
                               break;
                           case "QWLASTDATE":
                               value = _data.LastRecordDate;
                               break;
                           case "QWLASTTIME":
                               value = _data.LastRecordTime;
                               break;
                           case "QWVERSION":
                               {
                                   FileVersionInfo versionInfo = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location);
                                   value = $"{versionInfo.FileMajorPart}.{versionInfo.FileMinorPart}.{versionInfo.FilePrivatePart}";
                                   break;
                               }
                       }

                       _mergeValues.Add(field, ApplyFieldFormat(tokens, value));
                   }
               }
           });
        }

        /// <summary>
        /// Returns the first IPv4 address of the local host, or null when it has none.
        /// </summary>
        private string GetIPV4Address()
        {
            return (from ip in Dns.GetHostAddresses(Dns.GetHostName())
                    where ip.AddressFamily == AddressFamily.InterNetwork
                    select ip.ToString()).FirstOrDefault();
        }

        /// <summary>
        /// Returns the first IPv6 address of the local host, or null when it has none.
        /// </summary>
        private string GetIPV6Address()
        {
            return (from ip in Dns.GetHostAddresses(Dns.GetHostName())
                    where ip.AddressFamily == AddressFamily.InterNetworkV6
                    select ip.ToString()).FirstOrDefault();
        }

        private void BindPromptFields()
        {
            new ExecutionTimer(_TimingLogger, "BindPromptFields").Using(logger =>
           {
               // Asks the user once for each prompt token. Answers are stored on _data, so the
               // same token in another field or a later merge reuses the answer without a dialog.
               string[] promptFields = _mergeFieldNames.Where(field => field.StartsWith("PROMPT[", StringComparison.InvariantCultureIgnoreCase) && field.EndsWith("]")).ToArray();

               if (promptFields.Length == 0)
               {
                   return;
               }

               foreach (string field in promptFields)
               {
                   if (!_mergeValues.ContainsKey(field))
                   {
                       string promptToken = _fieldTokenExtractor.ExtractTokens(field)[0];
                       string value = string.Empty;

                       if (_data.Prompts.ContainsKey(promptToken))
                       {
                           value = _data.Prompts[promptToken];
                       }
                       else
                       {
                           // The dialog shows the decoded token as its question.
                           using (PromptDialog dialog = new PromptDialog(DocumentTokens.DecodeToken(promptToken)))
                           {
                               if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                               {
                                   value = dialog.Response;
                               }
                           }

                           // A cancelled dialog stores an empty answer, so the user is not asked
                           // again for that token.
                           _data.Prompts.Add(promptToken, value);
                       }

                       _mergeValues.Add(field, value);
                   }
               }
           });
        }

        private void BindVariableFields()
        {
            new ExecutionTimer(_TimingLogger, "BindVariableFields").Using(logger =>
            {
                // Binds each VALUE field to its cached value. The variable's MaxLength is used as
                // the output width when the variable is known.
                string[] variableFields = _mergeFieldNames.Where(field => field.StartsWith("VALUE[", StringComparison.InvariantCultureIgnoreCase) && field.EndsWith("]")).ToArray();

                if (variableFields.Length == 0)
                {
                    return;
                }

                foreach (string field in variableFields)
                {
                    if (!_mergeValues.ContainsKey(field))
                    {
                        List<string> tokens = _fieldTokenExtractor.ExtractTokens(field);
                        string variableToken = tokens[0];
                        string value = string.Empty;
                        int? maxLength = null;

                        if (_data.Variables.ContainsKey(variableToken))
                        {
                            value = _data.Variables[variableToken];
                            // _variables is null when no repository was opened, giving no width.
                            maxLength = _variables?.GetValueOrDefault(DocumentTokens.DecodeToken(variableToken))?.MaxLength;
                        }

                        _mergeValues.Add(field, ApplyFieldFormat(tokens, value, maxLength));
                    }
                }
            });
        }

        private void BindStatisticsFields()
        {
            new ExecutionTimer(_TimingLogger, "BindVariableFields").Using(logger =>
            {
                // Binds each STATISTIC field from the cache, using the same key that
                // ProcessStatisticField built.
                string[] statisticFields = _mergeFieldNames.Where(field => field.StartsWith("STATISTIC[", StringComparison.InvariantCultureIgnoreCase) && field.EndsWith("]")).ToArray();

                if (statisticFields.Length == 0)
                {
                    return;
                }

                foreach (string field in statisticFields)
                {
                    if (!_mergeValues.ContainsKey(field))
                    {
                        List<string> tokens = _fieldTokenExtractor.ExtractTokens(field);

                        // With fewer than two tokens there is no statistic to look up, so an empty
                        // value is formatted instead.
                        if (tokens.Count < 2)
                        {
                            _mergeValues.Add(field, ApplyStatisticFieldFormat(tokens, new QWStatisticValue()));
                            continue;
                        }

                        string statisticAbbreviation = DocumentTokens.DecodeToken(tokens[0]);
                        string statisticFieldName = DocumentTokens.DecodeToken(tokens[1]);

                        string statisticToken = GetStatisticToken(statisticAbbreviation, statisticFieldName, tokens);

                        QWStatisticValue statisticValue = new QWStatisticValue();
                        int? maxLength = null;

                        if (_data.Statistics.ContainsKey(statisticToken))
                        {
                            statisticValue = _data.Statistics[statisticToken];
                            // The width comes from the variable named by the second token, so
                            // statistics on one variable share its MaxLength.
                            maxLength = _variables?.GetValueOrDefault(statisticFieldName)?.MaxLength;
                        }

                        _mergeValues.Add(field, ApplyStatisticFieldFormat(tokens, statisticValue, maxLength));
                    }
                }
            });
        }

        /// <summary>
        /// Uses the first token starting with "FORMAT " anywhere in the list. Its remainder is
        /// decoded, parsed as a DocumentFieldFormat and applied with the optional width. Without
        /// such a token the value passes through unchanged, even if it is null.
        /// </summary>
        private string ApplyFieldFormat(IReadOnlyList<string> tokens, string value, int? outputWidth = null)
        {
            string formatToken = tokens.FirstOrDefault(token => token.StartsWith("FORMAT ", StringComparison.OrdinalIgnoreCase));
            if (formatToken == null)
            {
                return value;
            }

            return DocumentFieldFormat.FromFormatString(DocumentTokens.DecodeToken(formatToken.Substring("FORMAT ".Length))).FormatValue(value ?? string.Empty, outputWidth);
        }

        /// <summary>
        /// A numeric format gets the raw number when one exists, so numeric formatting works on the
        /// number rather than on text. Any other format, or a missing number, formats the
        /// repository's text instead. Without a FORMAT token that text is returned as it is, or
        /// empty when there is none.
        /// </summary>
        private string ApplyStatisticFieldFormat(IReadOnlyList<string> tokens, QWStatisticValue statistic, int? outputWidth = null)
        {
            string formatToken = tokens.FirstOrDefault(token => token.StartsWith("FORMAT ", StringComparison.OrdinalIgnoreCase));
            if (formatToken == null)
            {
                return statistic.FormattedValue ?? string.Empty;
            }

            DocumentFieldFormat format = DocumentFieldFormat.FromFormatString(DocumentTokens.DecodeToken(formatToken.Substring("FORMAT ".Length)));

            if (format.Type != DocumentFieldType.Numeric || !statistic.NumericValue.HasValue)
            {
                return format.FormatValue(statistic.FormattedValue ?? string.Empty, outputWidth);
            }

            return format.FormatValue(statistic.NumericValue.Value, outputWidth);
        }
    }
}
