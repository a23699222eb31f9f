using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;

namespace PELTENOR.LegacyCOM.Interop.QWAccess60
{
    /// <summary>
    /// Provides quick, cached access to key settings in a TalneVo 6 .QVW view file
    /// </summary>
    /// <remarks>
    /// This class can avoid the necessity to instantiate COM objects or use the
    /// QWViewSchemaReaderWrapper class to open a view file, which have performance overhead.
    ///
    /// The object supports peeking at the following key pieces of data:
    /// - Whether the view is summarized
    /// - Selection filter, prompt filters, field filters
    /// - File version and title
    ///
    /// Upon loading a view file, its data is cached in-memory, and returned on the next request
    /// so long as the file's last modified timestamp has not changed.
    ///
    /// This class is thread-safe.
    /// </remarks>
    public sealed class QWViewFileInfo
    {
        /// <summary>
        /// One cache slot per full path, keyed case-insensitively; it remembers which file
        /// timestamp and which loadFields flag produced the parsed result.
        /// </summary>
        private sealed class CacheEntry
        {
            public DateTime LastWriteTimeUtc { get; set; }
            public bool LoadFields { get; set; }
            public QWViewFileInfo Parsed { get; set; }
        }

        /// <summary>
        /// Shared by all callers across threads, so every read or write of this dictionary must
        /// hold _cacheLock.
        /// </summary>
        private static readonly Dictionary<string, CacheEntry> _cache = new Dictionary<string, CacheEntry>(StringComparer.OrdinalIgnoreCase);
        /// <summary>
        /// NoRecursion means no code may call Load or the ClearCache methods while already holding
        /// this lock, or it will throw.
        /// </summary>
        private static readonly ReaderWriterLockSlim _cacheLock = new ReaderWriterLockSlim(LockRecursionPolicy.NoRecursion);

        /// <summary>
        /// Held as the concrete dictionary, but Sections exposes it only as read-only, so a cached
        /// instance handed to many callers is never changed through this class.
        /// </summary>
        private readonly Dictionary<string, QWFileSection> _sections;

        public IReadOnlyDictionary<string, QWFileSection> Sections => _sections;

        private QWViewFileInfo(Dictionary<string, QWFileSection> sections)
        {
            _sections = sections;
        }

        /// <summary>
        /// Loads a SharedViews .qvw file as a ViewInfo
        /// </summary>
        /// <param name="path">Path to the file (absolute or relative)</param>
        /// <param name="loadFields">If we want to include field info (statistics, rules)</param>
        public static QWViewFileInfo Load(string path, bool loadFields = true)
        {
            // A null path is a caller error and throws, while an unusable or missing file quietly
            // gives an empty view instead.
            if (path == null) throw new ArgumentNullException(nameof(path));

            string fullPath;
            try
            {
                fullPath = Path.GetFullPath(path);
            }
            catch
            {
                // Treat unresolvable paths (rooted without drive, UNC issues, illegal chars) as invalid view files
                return CreateEmpty();
            }

            // A missing file gives an empty instance, and that result is not cached, so a file
            // created later is picked up on the next call.
            if (!File.Exists(fullPath))
            {
                return CreateEmpty();
            }

            DateTime lastWriteUtc;
            try
            {
                // This timestamp is taken before parsing so that a write made during parsing can
                // be detected afterwards.
                lastWriteUtc = File.GetLastWriteTimeUtc(fullPath);
            }
            catch
            {
                return CreateEmpty();
            }

            // Fast path: check cache with read lock
            _cacheLock.EnterReadLock();
            try
            {
                // A hit needs the same timestamp and the same loadFields flag. A load with a
                // different flag is re-parsed and replaces the entry, so alternating flags on one
                // file never hit the cache.
                if (_cache.TryGetValue(fullPath, out var cached) &&
                    cached.LastWriteTimeUtc == lastWriteUtc &&
                    cached.LoadFields == loadFields &&
                    cached.Parsed != null)
                {
                    return cached.Parsed;
                }
            }
            finally
            {
                _cacheLock.ExitReadLock();
            }

            // Parsing runs with no lock held so slow file reads never block other callers. Two
            // threads may therefore parse the same file at once, and the last one to write wins.
            var parsedValue = new QWViewFileInfo(ParseViewSections(fullPath, loadFields));
            
            // Slow path: parse outside lock, then acquire write lock to populate cache
            _cacheLock.EnterWriteLock();
            try
            {
                // Only cache if the file has not changed since it was read
                if (LegacyCOMUtils.GetLastWriteTimeUtcOrMinValue(fullPath) != lastWriteUtc)
                {
                    return parsedValue;
                }

                // This overwrites any entry for the path, including one stored by a concurrent
                // parse.
                _cache[fullPath] = new CacheEntry
                {
                    LastWriteTimeUtc = lastWriteUtc,
                    LoadFields = loadFields,
                    Parsed = parsedValue,
                };
                return parsedValue;
            }
            finally
            {
                _cacheLock.ExitWriteLock();
            }
        }

        private static Dictionary<string, QWFileSection> ParseViewSections(string path, bool loadFields)
        {
            return QWFileParser.Parse(path, loadFields);
        }

        private static QWViewFileInfo CreateEmpty()
        {
            // The empty dictionary uses the same case-insensitive comparer as parsed files, so
            // section lookups behave alike. Every property then returns its default value.
            return new QWViewFileInfo(new Dictionary<string, QWFileSection>(StringComparer.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Clears the cached view info for a specific file, forcing re-parse on next load
        /// </summary>
        public static void ClearCacheForPath(string path)
        {
            if (path == null) throw new ArgumentNullException(nameof(path));

            string fullPath;
            try
            {
                // This must resolve the same way as Load does, or the key would not match the
                // cached entry.
                fullPath = Path.GetFullPath(path);
            }
            catch
            {
                // Invalid path, nothing to clear
                return;
            }

            _cacheLock.EnterWriteLock();
            try
            {
                _cache.Remove(fullPath);
            }
            finally
            {
                _cacheLock.ExitWriteLock();
            }
        }

        /// <summary>
        /// Clears the entire view file cache
        /// </summary>
        public static void ClearCache()
        {
            _cacheLock.EnterWriteLock();
            try
            {
                _cache.Clear();
            }
            finally
            {
                _cacheLock.ExitWriteLock();
            }
        }

        /// <summary>
        /// Get the internal title of the view
        /// </summary>
        public string Title
        {
            get { return QWFileParser.GetString(_sections, "GENERAL", "TITLE"); }
        }

        /// <summary>
        /// Get the internal TalneVo version of the saved view
        /// </summary>
        public string Version
        {
            get { return QWFileParser.GetString(_sections, "GENERAL", "VERSION"); }
        }

        /// <summary>
        /// Get the selection filter type
        /// </summary>
        /// <remarks>
        /// -1 = unset
        ///  0 = range filter
        ///  1 = latest filter
        ///  2 = lookback filter
        /// </remarks>
        public int FilterType
        {
            // Missing or unparsable values fall back to the default after ??. Note that some
            // defaults are not 0, for example ShiftDuration is 8 and YearStart is 1.
            get { return QWFileParser.GetInt(_sections, "SELECTION", "FILTERTYPE") ?? -1; }
        }

        /// <summary>
        /// Get the from selection type
        /// </summary>
        /// <remarks>
        /// 0 = from start
        /// 1 = absolute datetime
        /// 2 = relative window
        /// </remarks>
        public int FromType
        {
            get { return QWFileParser.GetInt(_sections, "SELECTION", "FROMTYPE") ?? 0; }
        }

        /// <summary>
        /// Get the to selection type
        /// </summary>
        /// <remarks>
        /// 0 = to end
        /// 1 = absolute datetime
        /// 2 = relative window
        /// </remarks>
        public int ToType
        {
            get { return QWFileParser.GetInt(_sections, "SELECTION", "TOTYPE") ?? 0; }
        }

        /// <summary>
        /// Get the 'to' selection date time
        /// </summary>
        public DateTime? ToDateTime
        {
            get { return QWFileParser.GetDateTime(_sections, "SELECTION", "TODATETIME", "yyyy-MM-dd HH:mm:ss"); }
        }

        /// <summary>
        /// Get the backwards filter relative window value
        /// </summary>
        /// <remarks>
        /// If the 'units' are set to -1, the units are represented in raw minutes
        /// </remarks>
        public int? BackwardAmount
        {
            get { return QWFileParser.GetInt(_sections, "SELECTION", "BWDAMOUNT"); }
        }

        /// <summary>
        /// Get the backwards filter relative window units
        /// </summary>
        /// <remarks>
        /// -1 = minutes
        ///  0 = days
        ///  1 = weeks
        ///  2 = months
        /// </remarks>
        public int? BackwardUnits
        {
            get { return QWFileParser.GetInt(_sections, "SELECTION", "BWDUNITS"); }
        }

        /// <summary>
        /// Get the forwards filter relative window value
        /// </summary>
        /// <remarks>
        /// If the 'units' are set to -1, the units are represented in raw minutes
        /// </remarks>
        public int? ForwardAmount
        {
            get { return QWFileParser.GetInt(_sections, "SELECTION", "FWDAMOUNT"); }
        }

        /// <summary>
        /// Get the forwards filter relative window units
        /// </summary>
        /// <remarks>
        /// -1 = minutes
        ///  0 = days
        ///  1 = weeks
        ///  2 = months
        /// </remarks>
        public int? ForwardUnits
        {
            get { return QWFileParser.GetInt(_sections, "SELECTION", "FWDUNITS"); }
        }

        /// <summary>
        /// Get the summarized-by value
        /// </summary>
        /// <remarks>
        /// 0 = none
        /// 1 = user defined interval
        /// 2 = shift
        /// 3 = hour
        /// 4 = day
        /// 5 = week
        /// 6 = month
        /// 7 = quarter
        /// 8 = year
        /// </remarks>
        public int SummarizedBy
        {
            get { return QWFileParser.GetInt(_sections, "OPTIONS", "SUMMARIZEDBY") ?? 0; }
        }

        /// <summary>
        /// Get whether to include alarms during summarization
        /// </summary>
        public bool SummarizedCalculateAlarms
        {
            get { return QWFileParser.GetBool(_sections, "OPTIONS", "SUMCALCALARMS") ?? false; }
        }

        /// <summary>
        /// Get the interval length when summarizing by interval
        /// </summary>
        public int Interval
        {
            get { return QWFileParser.GetInt(_sections, "OPTIONS", "INTERVAL") ?? 0; }
        }

        /// <summary>
        /// Get whether to include NULL intervals when summarizing
        /// </summary>
        public bool IncludeNullIntervals
        {
            get { return QWFileParser.GetBool(_sections, "OPTIONS", "NULLINTERVAL") ?? false; }
        }

        /// <summary>
        /// Get whether to include NULL pivots when summarizing
        /// </summary>
        public bool IncludeNullPivots
        {
            get { return QWFileParser.GetBool(_sections, "OPTIONS", "NULLPIVOTS") ?? false; }
        }

        /// <summary>
        /// Get the shift start time
        /// </summary>
        public string ShiftStart
        {
            get { return QWFileParser.GetString(_sections, "OPTIONS", "SHIFTSTART"); }
        }

        /// <summary>
        /// Get the shift duration
        /// </summary>
        public int ShiftDuration
        {
            get { return QWFileParser.GetInt(_sections, "OPTIONS", "SHIFTDURATION") ?? 8; }
        }

        /// <summary>
        /// Get the start day of the week
        /// </summary>
        /// <remarks>
        /// 0 = Sunday
        /// 1 = Monday
        /// 2 = Tuesday
        /// 3 = Wednesday
        /// 4 = Thursday
        /// 5 = Friday
        /// 6 = Saturday
        /// </remarks>
        public int WeekStart
        {
            get { return QWFileParser.GetInt(_sections, "OPTIONS", "WEEKSTART") ?? 0; }
        }

        /// <summary>
        /// Get the start month of the year
        /// </summary>
        /// <remarks>
        /// 1 = January
        /// 2 = February
        /// 3 = March
        /// 4 = April
        /// 5 = May
        /// 6 = June
        /// 7 = July
        /// 8 = August
        /// 9 = September
        /// 10 = October
        /// 11 = November
        /// 12 = December
        /// </remarks>
        public int YearStart
        {
            get { return QWFileParser.GetInt(_sections, "OPTIONS", "YEARSTART") ?? 1; }
        }

        /// <summary>
        /// Get the return screen value
        /// </summary>
        /// <remarks>
        /// 0 = screen 1
        /// 1 = screen 2
        /// 2 = results
        /// 3 = reports
        /// 4 = trends
        /// 5 = processlogs
        /// 6 = histogram
        /// 7 = pareto
        /// </remarks>
        public int ReturnScreen
        {
            get { return QWFileParser.GetInt(_sections, "OPTIONS", "RETURNSCREEN") ?? 0; }
        }

        /// <summary>
        /// Get whether to exclude empty tables
        /// </summary>
        public bool ExcludeEmpty
        {
            get { return QWFileParser.GetBool(_sections, "OPTIONS", "EXCLUDEEMPTY") ?? false; }
        }

        /// <summary>
        /// Get the report type value
        /// </summary>
        /// <remarks>
        /// 0 = summary report
        /// 1 = extended report
        /// </remarks>
        public int ReportType
        {
            get { return QWFileParser.GetInt(_sections, "REPORT", "TYPE") ?? 0; }
        }

        /// <summary>
        /// Get the report header
        /// </summary>
        public string ReportHeader
        {
            get { return QWFileParser.GetString(_sections, "REPORT", "HEADER"); }
        }

        /// <summary>
        /// Get the report footer
        /// </summary>
        public string ReportFooter
        {
            get { return QWFileParser.GetString(_sections, "REPORT", "FOOTER"); }
        }

        /// <summary>
        /// Get whether to use numerical data only
        /// </summary>
        public bool ReportNumericOnly
        {
            get { return QWFileParser.GetBool(_sections, "REPORT", "NUMERICONLY") ?? false; }
        }

        /// <summary>
        /// Get whether to include detail
        /// </summary>
        public bool ReportIncludeDetail
        {
            get { return QWFileParser.GetBool(_sections, "REPORT", "INCLUDEDETAIL") ?? false; }
        }

        /// <summary>
        /// Get whether to include columns
        /// </summary>
        public bool ReportIncludeCols
        {
            get { return QWFileParser.GetBool(_sections, "REPORT", "INCLUDECOLS") ?? true; }
        }

        /// <summary>
        /// Get whether to include statistics
        /// </summary>
        public bool ReportIncludeStats
        {
            get { return QWFileParser.GetBool(_sections, "REPORT", "INCLUDESTATS") ?? true; }
        }

        /// <summary>
        /// Get whether to include the current filter
        /// </summary>
        public bool ReportIncludeFilter
        {
            get { return QWFileParser.GetBool(_sections, "REPORT", "INCLUDEFILTER") ?? false; }
        }

        /// <summary>
        /// Get whether to include the report type
        /// </summary>
        public bool ReportHeaderType
        {
            get { return QWFileParser.GetBool(_sections, "REPORT", "HEADERTYPE") ?? true; }
        }

        /// <summary>
        /// Get the filters from the "FILTERING" section
        /// </summary>
        /// <remarks>
        /// Contains both the basic and advanced filters
        /// </remarks>
        public IReadOnlyList<string> Filters
        {
            get { return QWFileParser.GetAllValues(_sections, "FILTERING", "WHERE"); }
        }

        /// <summary>
        /// Get whether the view has prompt filters
        /// </summary>
        public bool HasPromptFilters
        {
            get
            {
                if (_sections.TryGetValue("FILTERING", out var filteringSection))
                {
                    var filters = filteringSection.GetAllValues("WHERE");
                    foreach (var filter in filters)
                    {
                        // Any '?' anywhere in a WHERE value counts as a prompt, including a
                        // literal question mark inside a compared string.
                        if (filter.Contains("?"))
                            return true;
                    }
                }
                return false;
            }
        }

        /// <summary>
        /// Get the rules from the "RULES" section
        /// </summary>
        /// <remarks>
        /// This represents Field Options
        /// </remarks>
        public IReadOnlyList<string> Rules
        {
            get { return QWFileParser.GetAllValues(_sections, "RULES", "RULE"); }
        }

        /// <summary>
        /// Get the statistics from the "STATISTICS" section
        /// </summary>
        public IReadOnlyList<string> Statistics
        {
            get { return QWFileParser.GetAllValues(_sections, "STATISTICS", "STATISTIC"); }
        }

        /// <summary>
        /// Get whether the view is summarized
        /// </summary>
        public bool IsSummarized
        {
            // Derived from SummarizedBy, so a missing OPTIONS section reads as not summarized.
            get { return SummarizedBy != 0; }
        }
    }
}
