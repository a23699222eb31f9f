using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;

namespace PELTENOR.LegacyCOM.Interop.QWAccess60
{
	/// <summary>
	/// Represents the parsed result of reading a .qwt file (PELTENOR Table configuration).
	/// Provides access to typed properties for common keys while still exposing all
	/// sections and values for advanced/custom inspection.
	/// </summary>
	public sealed class QWTFileInfo
	{
		/// <summary>
		/// Holds the sections as produced by the parser; every typed property reads from here on
		/// each access rather than storing its own copy.
		/// </summary>
		private readonly Dictionary<string, QWFileSection> _sections;
		private readonly List<QWViewInfo> _views;

		private QWTFileInfo(Dictionary<string, QWFileSection> sections, List<QWViewInfo> views, int defaultView)
		{
			_sections = sections;
			_views = views;
			DefaultView = defaultView;
		}

		/// <summary>
		/// Parses the file at the specified path and returns a new <see cref="QWTFileInfo"/> instance.
		/// Uses an in-memory cache: if the file was already parsed and has not changed (same last write time), returns the cached instance.
		/// Section and key lookups are case-insensitive.
		/// </summary>
		/// <param name="path">The full path to the .qwt file.</param>
		/// <param name="loadFields">
		/// If true (default), parses per-column field metadata (&lt;COLUMN0 NCOLS&gt;, &lt;COLUMN1 WIDTH&gt;, ...). 
		/// Set to false to skip expensive column parsing when only summary/metadata is needed; useful for large files.
		/// </param>
		public static QWTFileInfo Load(string path, bool loadFields = true)
		{
			// A null path is a caller error, but a malformed path, a missing file or an unreadable
			// timestamp all return an empty instance instead of throwing. That empty instance is
			// never cached, so the next call checks the disk again.
			if (path == null)
				throw new ArgumentNullException(nameof(path));

			string fullPath;
			try
			{
				fullPath = Path.GetFullPath(path);
			}
			catch
			{
				// An empty instance has no sections, no views and DefaultView 0, so every typed
				// property falls back to null, 0 or an empty list.
				return CreateEmpty();
			}

			if (!File.Exists(fullPath))
				return CreateEmpty();

			DateTime lastWriteTimeUtc;
			try
			{
				lastWriteTimeUtc = File.GetLastWriteTimeUtc(fullPath);
			}
			catch
			{
				return CreateEmpty();
			}

			string viewsPath = GetViewsFilePath(fullPath);
			// The view file takes part in the cache key, so editing only the view layout still
			// forces a re-parse even when the main file is unchanged.
			DateTime viewsLastWriteTimeUtc = LegacyCOMUtils.GetLastWriteTimeUtcOrMinValue(viewsPath);

			_cacheLock.EnterReadLock();
			try
			{
				// A hit needs both timestamps and the same loadFields flag to match. A result
				// parsed without field metadata is never handed to a caller that asked for it, and
				// a full parse is not reused for a summary request either; the two simply replace
				// each other in the single slot per path.
				if (_cache.TryGetValue(fullPath, out CacheEntry cached) &&
				    cached.LastWriteTimeUtc == lastWriteTimeUtc &&
				    cached.ViewsLastWriteTimeUtc == viewsLastWriteTimeUtc &&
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

			// Parsing runs outside any lock, so two threads missing on the same path may both
			// parse it. The later writer overwrites the earlier entry, which costs only duplicate
			// work.
			var sections = ParseQwtSections(fullPath, loadFields);
			var views = ParseViews(viewsPath, out int defaultView);
			var result = new QWTFileInfo(sections, views, defaultView);

			_cacheLock.EnterWriteLock();
			try
			{
				// Timestamps are re-read under the write lock, so a file that changed while it was
				// being parsed is caught before its result is stored. Missing files read as
				// DateTime.MinValue, which keeps the check consistent when the view file is
				// absent.
				DateTime currentLastWriteTimeUtc = LegacyCOMUtils.GetLastWriteTimeUtcOrMinValue(fullPath);
				DateTime currentViewsLastWriteTimeUtc = LegacyCOMUtils.GetLastWriteTimeUtcOrMinValue(viewsPath);
				if (currentLastWriteTimeUtc != lastWriteTimeUtc || currentViewsLastWriteTimeUtc != viewsLastWriteTimeUtc)
				{
					// File has changed since we parsed it, so return our parsed result but don't cache it because it is stale.
					// This is a rare edge case, only occurring if the file is modified between our initial check and the parse completing.
					return result;
				}
				// Each path holds one entry, so a load with a different loadFields value replaces
				// the previous entry rather than adding a second one.
				_cache[fullPath] = new CacheEntry
				{
					LastWriteTimeUtc = lastWriteTimeUtc,
					ViewsLastWriteTimeUtc = viewsLastWriteTimeUtc,
					LoadFields = loadFields,
					Parsed = result
				};
				return result;
			}
			finally
			{
				_cacheLock.ExitWriteLock();
			}
		}

		private static Dictionary<string, QWFileSection> ParseQwtSections(string path, bool loadFields)
		{
			return QWFileParser.Parse(path, loadFields);
		}

		private static List<QWViewInfo> ParseViews(string viewsPath, out int defaultView)
		{
			return QWViewsConfigurationFileParser.Parse(viewsPath, out defaultView);
		}

		private static string GetViewsFilePath(string qwtPath)
		{
			return qwtPath.ToViewConfigurationFilePath();
		}
		/// <summary>
		/// The empty dictionary uses case-insensitive keys so lookups behave the same as on a
		/// parsed instance.
		/// </summary>
		private static QWTFileInfo CreateEmpty() => new QWTFileInfo(
			new Dictionary<string, QWFileSection>(StringComparer.OrdinalIgnoreCase),
			new List<QWViewInfo>(),
			defaultView: 0);


		/// <summary>
		/// Clears the cached entry for a specific path. Thread-safe. Next <see cref="Load"/> for that path will re-read from disk.
		/// </summary>
		public static void ClearCacheForPath(string path)
		{
			if (path == null)
				throw new ArgumentNullException(nameof(path));
			string fullPath;
			try
			{
				// The path is normalised the same way as in Load so that relative and absolute
				// forms of one file remove the same entry. A path that cannot be normalised could
				// never have been cached, so returning quietly is enough.
				fullPath = Path.GetFullPath(path);
			}
			catch
			{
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
		/// Clears the entire parse cache. Thread-safe. Call when the host requests a full reload.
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
		/// Title from [GENERAL] TITLE.
		/// </summary>
		public string Title => QWFileParser.GetString(_sections, "GENERAL", "TITLE");

		/// <summary>
		/// Version from [GENERAL] VERSION.
		/// </summary>
		public string Version => QWFileParser.GetString(_sections, "GENERAL", "VERSION");

		/// <summary>
		/// Lock variable index from [GENERAL] LOCKVAR, or 0 if not set.
		/// </summary>
		public int LockVariable => QWFileParser.GetInt(_sections, "GENERAL", "LOCKVAR") ?? 0;

		/// <summary>
		/// History setting from [GENERAL] HISTORY, or 0 if not set.
		/// </summary>
		public int History => QWFileParser.GetInt(_sections, "GENERAL", "HISTORY") ?? 0;

		/// <summary>
		/// X-axis mode from [GENERAL] XAXIS, or 0 if not set.
		/// </summary>
		public int XAxis => QWFileParser.GetInt(_sections, "GENERAL", "XAXIS") ?? 0;

		/// <summary>
		/// Annotate1 setting from [GENERAL] ANNOTATE1, or 0 if not set.
		/// </summary>
		public int Annotate1 => QWFileParser.GetInt(_sections, "GENERAL", "ANNOTATE1") ?? 0;

		/// <summary>
		/// Annotate2 setting from [GENERAL] ANNOTATE2, or 0 if not set.
		/// </summary>
		public int Annotate2 => QWFileParser.GetInt(_sections, "GENERAL", "ANNOTATE2") ?? 0;

		/// <summary>
		/// Pre-process file path from [GENERAL] PREPROCESS, or null/empty if not set.
		/// </summary>
		public string PreProcess => QWFileParser.GetString(_sections, "GENERAL", "PREPROCESS");

		/// <summary>
		/// Post-process file path from [GENERAL] POSTPROCESS, or null/empty if not set.
		/// </summary>
		public string PostProcess => QWFileParser.GetString(_sections, "GENERAL", "POSTPROCESS");

		/// <summary>
		/// Log file path from [GENERAL] LOGFILE, or null/empty if not set.
		/// </summary>
		public string LogFile => QWFileParser.GetString(_sections, "GENERAL", "LOGFILE");

		/// <summary>
		/// Auto-number setting from [GENERAL] AUTONUMBER, or 0 if not set.
		/// </summary>
		public int AutoNumber => QWFileParser.GetInt(_sections, "GENERAL", "AUTONUMBER") ?? 0;

		/// <summary>
		/// Help file path from [GENERAL] HELPFILE, or null/empty if not set.
		/// </summary>
		public string HelpFile => QWFileParser.GetString(_sections, "GENERAL", "HELPFILE");

		/// <summary>
		/// Limit percentage from [GENERAL] LIMITPERCENT, or 0 if not set.
		/// </summary>
		public int LimitPercent => QWFileParser.GetInt(_sections, "GENERAL", "LIMITPERCENT") ?? 0;

		/// <summary>
		/// Limit max from [GENERAL] LIMITMAX, or 0 if not set.
		/// </summary>
		public int LimitMax => QWFileParser.GetInt(_sections, "GENERAL", "LIMITMAX") ?? 0;

		/// <summary>
		/// Limit min from [GENERAL] LIMITMIN, or 0 if not set.
		/// </summary>
		public int LimitMin => QWFileParser.GetInt(_sections, "GENERAL", "LIMITMIN") ?? 0;

		/// <summary>
		/// Security variable index from [GENERAL] SECVARIABLE, or 0 if not set.
		/// </summary>
		public int SecVariable => QWFileParser.GetInt(_sections, "GENERAL", "SECVARIABLE") ?? 0;

		/// <summary>
		/// Show message log flag from [GENERAL] SHOWMESSAGELOG (1 = true, 0 = false), or null if not set.
		/// </summary>
		public bool? ShowMessageLog => QWFileParser.GetBool(_sections, "GENERAL", "SHOWMESSAGELOG");

		/// <summary>
		/// Last edit timestamp from [LASTEDIT] DATETIME, parsed as yyyy-MM-dd HH:mm:ss, or null if not set or invalid.
		/// </summary>
		public DateTime? LastEditDateTime => QWFileParser.GetDateTime(_sections, "LASTEDIT", "DATETIME", "yyyy-MM-dd HH:mm:ss");

		/// <summary>
		/// Workstation name from [LASTEDIT] WORKSTATION, or null/empty if not set.
		/// </summary>
		public string LastEditWorkstation => QWFileParser.GetString(_sections, "LASTEDIT", "WORKSTATION");

		/// <summary>
		/// Workstation user from [LASTEDIT] WORKSTATIONUSER, or null/empty if not set.
		/// </summary>
		public string LastEditWorkstationUser => QWFileParser.GetString(_sections, "LASTEDIT", "WORKSTATIONUSER");

		/// <summary>
		/// Executable name from [LASTEDIT] EXE, or null/empty if not set.
		/// </summary>
		public string LastEditExecutable => QWFileParser.GetString(_sections, "LASTEDIT", "EXE");

		/// <summary>
		/// PELTENOR access version at last edit from [LASTEDIT] QWACCESSVERSION, or null/empty if not set.
		/// </summary>
		public string LastEditQWAccessVersion => QWFileParser.GetString(_sections, "LASTEDIT", "QWACCESSVERSION");

		/// <summary>
		/// PELTENOR version at last edit from [LASTEDIT] QWVERSION, or null/empty if not set.
		/// </summary>
		public string LastEditQWVersion => QWFileParser.GetString(_sections, "LASTEDIT", "QWVERSION");

		/// <summary>
		/// PELTENOR user at last edit from [LASTEDIT] QWUSER, or null/empty if not set.
		/// </summary>
		public string LastEditQWUser => QWFileParser.GetString(_sections, "LASTEDIT", "QWUSER");

		/// <summary>
		/// Record length from [FILE] RECORDLEN.
		/// </summary>
		public int RecordLen => QWFileParser.GetInt(_sections, "FILE", "RECORDLEN") ?? QWFileParser.GetInt(_sections, "SYSTEM", "RECORDLEN") ?? 0;

		/// <summary>
		/// Number of fields (columns) from [FILE] FIELDS.
		/// </summary>
		public int FieldCount => QWFileParser.GetInt(_sections, "FILE", "FIELDS") ?? QWFileParser.GetInt(_sections, "SYSTEM", "FIELDS") ?? 0;

		/// <summary>
		/// Rule file paths (validation/format rules) from [RULES] RULE entries.
		/// </summary>
		public IReadOnlyList<string> Rules => QWFileParser.GetAllValues(_sections, "RULES", "RULE");

		/// <summary>
		/// All sections with their key-value pairs.
		/// </summary>
		public IReadOnlyDictionary<string, QWFileSection> Sections => _sections;

		/// <summary>
		/// View definitions from the .pvv file (size, position, visible, external browser) for this .qwt. Empty if .pvv is missing.
		/// </summary>
		public IReadOnlyList<QWViewInfo> Views => _views;

		/// <summary>
		/// Default view index (1-based) from the view configuration file for this file: the view shown on open when the user does not request a specific view. 
		/// 0 means use View 1 (first window). Negative values indicate external browser.
		/// </summary>
		public int DefaultView { get; private set; }

		/// <summary>
		/// This cache is shared by all callers in the process and keyed by full path without regard
		/// to case, matching Windows file name rules. Entries are removed only by the two clear
		/// methods or replaced on the next load; nothing expires them otherwise.
		/// </summary>
		private static readonly Dictionary<string, CacheEntry> _cache = new Dictionary<string, CacheEntry>(StringComparer.OrdinalIgnoreCase);
		/// <summary>
		/// NoRecursion means the lock must not be taken again on the same thread. Load, for
		/// example, gives up the read lock before it takes the write lock, because upgrading in
		/// place would throw.
		/// </summary>
		private static readonly ReaderWriterLockSlim _cacheLock = new ReaderWriterLockSlim(LockRecursionPolicy.NoRecursion);

		/// <summary>
		/// A mutable holder, but it is only written while the write lock is held, when a new entry
		/// is created.
		/// </summary>
		private sealed class CacheEntry
		{
			public DateTime LastWriteTimeUtc { get; set; }
			public DateTime ViewsLastWriteTimeUtc { get; set; }
			public bool LoadFields { get; set; }
			public QWTFileInfo Parsed { get; set; }
		}
	}
}
