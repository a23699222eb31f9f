using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;

namespace PELTENOR.LegacyCOM.Interop.QWAccess60
{
    /// <summary>
    /// Parses a QVM (view configuration) file and returns a list of views.
    /// Non-throwing: malformed files produce an empty list rather than exceptions.
    /// </summary>
    /// <example>
    /// Parses a QVM view configuration file and lists the views:
    /// <code>
    /// using System;
    /// using System.Collections.Generic;
    /// using QW.LegacyCOM.Interop.QWAccess60;
    ///
    /// void ListViews(string currentModelFilePath)
    /// {
    ///     var viewsPath = currentModelFilePath.ToViewConfigurationFilePath();
    ///     var views = QWViewsConfigurationFileParser.Parse(viewsPath, out int defaultViewId);
    ///
    ///     Console.WriteLine($"Default view id: {defaultViewId}");
    ///     foreach (QWViewInfo view in views)
    ///     {
    ///         // view.FilePath points to the view template (.V{id} / .QVM6.V{id}).
    ///         Console.WriteLine($"View {view.Id}: {view.Name} -> {view.FilePath}");
    ///     }
    /// }
    /// </code>
    /// </example>
    public static class QWViewsConfigurationFileParser
    {
        public static List<QWViewInfo> Parse(string viewsPath, out int defaultView)
        {
            // Stays 0 when the file has no valid DEFAULT entry; the value is never checked against
            // the parsed view ids.
            defaultView = 0;
            var views = new List<QWViewInfo>();

            if (string.IsNullOrWhiteSpace(viewsPath) || !File.Exists(viewsPath))
            {
                return views;
            }

            QWFileSection currentSection = null;
            try
            {
                foreach (var rawLine in File.ReadLines(viewsPath))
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
                        // Only a VIEWS section is read. Every other section sets the state to
                        // null, so its keys are skipped until the next VIEWS header.
                        currentSection = sectionName.Equals("VIEWS", StringComparison.OrdinalIgnoreCase)
                            ? new QWFileSection(sectionName)
                            : null;
                        continue;
                    }

                    if (currentSection == null)
                        continue;

                    var equalIndex = line.IndexOf('=');
                    if (equalIndex < 0)
                        continue;

                    var key = line.Substring(0, equalIndex).Trim();
                    var value = line.Substring(equalIndex + 1).Trim();

                    if (key.Length == 0)
                        continue;

                    if (key.Equals("DEFAULT", StringComparison.OrdinalIgnoreCase))
                    {
                        // If DEFAULT appears more than once, the last valid value wins.
                        if (int.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, out int parsedDefault))
                        {
                            defaultView = parsedDefault;
                        }

                        continue;
                    }

                    if (key.Equals("VIEW", StringComparison.OrdinalIgnoreCase))
                    {
                        // Expected format:
                        // [VIEWS]
                        // DEFAULT=2
                        // VIEW=1,Summary
                        // VIEW=2,Table

                        var separator = value.IndexOf(',');
                        // An empty id (for example ",Name") or a missing comma skips the entry.
                        if (separator <= 0)
                            continue;

                        var viewIdText = value.Substring(0, separator).Trim();
                        // The name keeps everything after the first comma, so names may contain
                        // commas.
                        var viewName = value.Substring(separator + 1).Trim();

                        if (!int.TryParse(viewIdText, NumberStyles.Integer, CultureInfo.InvariantCulture, out int viewId))
                            continue;

                        // Derived from the configuration path: "x.QVM6" becomes "x.QVM6.V2" and
                        // "x.QVM" becomes "x.V2".
                        var filePath = QWFileExtensions.ToViewTemplateFilePath(viewsPath, viewId);
                        views.Add(new QWViewInfo(viewId, viewName, filePath));
                    }
                }
            }
            catch
            {
                // All-or-nothing: views parsed before the failure are discarded, and defaultView
                // keeps whatever value it had reached.
                return new List<QWViewInfo>();
            }

            // Ids can appear in any order or repeat in the file; the output is ordered by id.
            // Duplicates are kept.
            views.Sort((a, b) => a.Id.CompareTo(b.Id));

            return views;
        }
    }
}
