using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Threading;

namespace PELTENOR.LegacyCOM.Interop.QWAccess60
{
    /// <summary>
    /// Loads and exposes the RULE definitions used by a QuickWEB model (.QWT).
    /// </summary>
    /// <preliminary/>
    public sealed class QWRulesFileInfo
    {
        /// <summary>
        /// Shared across all instances and keyed by full path; each entry is valid only while the
        /// file's last-write time matches.
        /// </summary>
        private static readonly Dictionary<string, CacheEntry> _cache =
            new Dictionary<string, CacheEntry>(StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// Without recursion: no method here calls into another while holding the lock.
        /// </summary>
        private static readonly ReaderWriterLockSlim _cacheLock =
            new ReaderWriterLockSlim(LockRecursionPolicy.NoRecursion);

        /// <summary>
        /// True when the rules file existed and was parsed successfully.
        /// </summary>
        public bool LoadedFromFile { get; private set; }

        /// <summary>
        /// Rules keyed by rule code (for example "AMP", "TENS", "MV").
        /// </summary>
        public IReadOnlyDictionary<string, QWRuleInfo> Rules => _rules;

        private readonly Dictionary<string, QWRuleInfo> _rules;

        private QWRulesFileInfo(Dictionary<string, QWRuleInfo> rules)
        {
            _rules = rules;
        }

        /// <summary>
        /// Loads RULES from an INI-like file and returns the parsed configuration.
        /// </summary>
        /// <param name="path">Full path to the .QWT file or a resolved rules file path.</param>
        /// <returns>
        /// Parsed <see cref="QWRulesFileInfo"/>.
        /// </returns>
        public static QWRulesFileInfo Load(string path)
        {
            if (string.IsNullOrWhiteSpace(path))
                return CreateEmpty();

            string fullPath;
            try
            {
                fullPath = Path.GetFullPath(path);
            }
            catch
            {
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

            // ---- READ CACHE ----
            _cacheLock.EnterReadLock();
            try
            {
                if (_cache.TryGetValue(fullPath, out var entry))
                {
                    // A file whose write time changed is reparsed; the stale entry is replaced
                    // below.
                    if (entry.LastWriteTimeUtc == lastWriteTimeUtc &&
                        entry.Parsed != null)
                    {
                        return entry.Parsed;
                    }
                }
            }
            finally
            {
                _cacheLock.ExitReadLock();
            }

            // ---- PARSE OUTSIDE LOCK (IMPORTANT FOR CONCURRENCY) ----
            var parsed = ParseFile(fullPath);

            // ---- WRITE CACHE ----
            _cacheLock.EnterWriteLock();
            try
            {
                // re-check in case the file changed while parsing
                DateTime currentWrite;
                try
                {
                    currentWrite = File.GetLastWriteTimeUtc(fullPath);
                }
                catch
                {
                    // File may be locked during save; keep the parsed result,
                    // but skip updating the cache this time.
                    return parsed ?? CreateEmpty();
                }

                // The file changed during the parse, so the result may mix old and new content. It
                // is returned but not cached.
                if (currentWrite != lastWriteTimeUtc)
                    return parsed ?? CreateEmpty();

                if (parsed == null)
                    parsed = CreateEmpty();

                // Failed parses are cached too, as empty results, until the file changes or the
                // cache is cleared.
                _cache[fullPath] = new CacheEntry
                {
                    LastWriteTimeUtc = lastWriteTimeUtc,
                    Parsed = parsed
                };

                return parsed;
            }
            finally
            {
                _cacheLock.ExitWriteLock();
            }
        }

        /// <summary>
        /// Parses the raw content of a rules file producing <see cref="QWRulesFileInfo"/>.
        /// </summary>
        /// <param name="path">Path to the rules file.</param>
        /// <returns>Parsed rules file information, or empty info when undefined/missing.</returns>
        private static QWRulesFileInfo ParseFile(string path)
        {
            var rules = new Dictionary<string, QWRuleInfo>(StringComparer.OrdinalIgnoreCase);
            QWRuleInfo current = null;

            try
            {
                foreach (var rawLine in File.ReadLines(path))
                {
                    var line = rawLine.Trim();

                    if (line.Length == 0)
                        continue;

                    if (line.StartsWith(";", StringComparison.Ordinal) ||
                        line.StartsWith("#", StringComparison.Ordinal))
                        continue;

                    if (line.StartsWith("[", StringComparison.Ordinal) &&
                        line.EndsWith("]", StringComparison.Ordinal))
                    {
                        var sectionName = line.Substring(1, line.Length - 2).Trim();

                        // Each [RULE] header starts a fresh rule; the rule is registered only once
                        // its CODE line is seen.
                        current = sectionName.Equals("RULE", StringComparison.OrdinalIgnoreCase)
                            ? new QWRuleInfo()
                            : null;
                        continue;
                    }

                    if (current == null)
                        continue;

                    var equalIndex = line.IndexOf('=');
                    if (equalIndex < 0)
                        continue;

                    var key = line.Substring(0, equalIndex).Trim();
                    var value = line.Substring(equalIndex + 1).Trim();

                    if (key.Length == 0)
                        continue;

                    // Keys that come before CODE still populate the pending rule, so CODE may
                    // appear anywhere in the section.
                    if (key.Equals("CODE", StringComparison.OrdinalIgnoreCase))
                    {
                        //Rule without code is not a rule.
                        if (string.IsNullOrEmpty(value))
                        {
                            continue;
                        }
                        //This COM expects unique rule codes because it maps codes to record fields
                        //on a per-record basis.
                        if (rules.ContainsKey(value))
                        {
                            // A duplicate code drops the whole section, so the first definition is
                            // kept and the rest of this section is ignored.
                            current = null;
                        }
                        else
                        {
                            current.Code = value;
                            rules[value] = current;
                        }
                        continue;
                    }
                    // An unparsable MIN leaves the earlier value, which defaults to 0.
                    if (key.Equals("MIN", StringComparison.OrdinalIgnoreCase))
                    {
                        if (int.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, out var num))
                            current.Min = num;

                        continue;
                    }

                    if (key.Equals("MAX", StringComparison.OrdinalIgnoreCase))
                    {
                        if (int.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, out var num))
                            current.Max = num;

                        continue;
                    }

                    if (key.Equals("COND", StringComparison.OrdinalIgnoreCase))
                    {
                        current.Cond = value;
                        continue;
                    }

                    if (key.Equals("ZONE", StringComparison.OrdinalIgnoreCase))
                    {
                        current.Zone = value;
                        continue;
                    }

                    if (key.Equals("DESC1", StringComparison.OrdinalIgnoreCase))
                    {
                        current.Desc1 = value;
                        continue;
                    }
                    if (key.Equals("DESC2", StringComparison.OrdinalIgnoreCase))
                    {
                        current.Desc2 = value;
                        continue;
                    }
                    if (key.Equals("DESC3", StringComparison.OrdinalIgnoreCase))
                    {
                        current.Desc3 = value;
                        continue;
                    }
                }
            }
            catch
            {
                return CreateEmpty();
            }

            // Rules without any CODE line are never added to the dictionary.
            return new QWRulesFileInfo(rules) { LoadedFromFile = true };
        }

        private static QWRulesFileInfo CreateEmpty()
        {
            return new QWRulesFileInfo(
                new Dictionary<string, QWRuleInfo>(StringComparer.OrdinalIgnoreCase))
            { LoadedFromFile = false };
        }

        /// <summary>
        /// Gets all rule codes defined in the model.
        /// </summary>
        public IReadOnlyCollection<string> GetRuleNames()
        {
            // A live view of the keys, enumerated in the comparer's case-insensitive key space.
            return _rules.Keys;
        }

        /// <summary>
        /// Retrieves rule metadata for the specified rule code.
        /// </summary>
        /// <param name="code">Rule code.</param>
        /// <param name="rule">
        /// When the method returns true it contains the rule
        /// definition; otherwise it contains null.
        /// </param>
        /// <returns>
        /// True when the rule exists in the rules file; otherwise false.
        /// </returns>
        public bool TryGetRule(string code, out QWRuleInfo rule)
        {
            // Null maps to empty so TryGetValue won't throw; that lookup finds nothing, because an
            // empty CODE is never stored.
            if (code is null)
                code = string.Empty;

            return _rules.TryGetValue(code, out rule);
        }

        /// <summary>
        /// Removes the cached rules file entry for the specified path.
        /// </summary>
        /// <param name="path">Path to the rules file.</param>
        public static void ClearCacheForPath(string path)
        {
            if (string.IsNullOrWhiteSpace(path))
                return;

            string fullPath;
            try
            {
                // Normalised the same way as Load, so relative and absolute spellings evict the
                // same entry.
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
        /// Clears the entire rules file parser cache.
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

        private sealed class CacheEntry
        {
            public DateTime LastWriteTimeUtc { get; set; }
            public QWRulesFileInfo Parsed { get; set; }
        }
    }

    /// <summary>
    /// Contains information about a single RULE defined in a QuickWEB model.
    /// </summary>
    public sealed class QWRuleInfo
    {
        public string Code { get; internal set; }

        public int Min { get; internal set; }

        public int Max { get; internal set; }

        public string Cond { get; internal set; }

        public string Zone { get; internal set; }

        public string Desc1 { get; internal set; }

        public string Desc2 { get; internal set; }

        public string Desc3 { get; internal set; }
    }
}
