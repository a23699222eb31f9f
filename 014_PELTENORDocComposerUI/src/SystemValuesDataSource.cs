/*
 * Supplies a fixed set of system value names and their descriptions for picking, built on first
 * use and then cached. The first read of Values fills a list of fifteen name and description pairs
 * and sorts it by name. GetFilteredValues then returns either that cached list or a filtered copy.
 * Both the loading and the filtering are timed through an ExecutionTimer on the class's logger.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using PELTENOR.Logging;

namespace PELTENOR.DocComposer.UI
{
    public class SystemValuesDataSource
    {
        private List<Tuple<string, string>> _values;
        /// <summary>
        /// Null until the first read; later reads reuse the same list, which the shown code never
        /// clears.
        /// </summary>
        private List<Tuple<string, string>> Values
        {
            get
            {
                if (_values == null)
                {
                    LoadValues();
                }

                return _values;
            }
        }
        private void LoadValues()
        {
            new ExecutionTimer(_TimingLogger, nameof(LoadValues)).Using((timer) =>
            {
                // Item1 holds the value name and Item2 its description.
                _values = new List<Tuple<string, string>>()
                {
                    new Tuple<string, string>("DATE", "The current date."),
                    new Tuple<string, string>("TIME", "The current time"),
                    new Tuple<string, string>("USERNAME", "The Windows username"),
                    new Tuple<string, string>("COMPUTERNAME", "The name of the computer"),
                    new Tuple<string, string>("IDENTIFIER", "A unique identifier used to identify the document generation"),
                    new Tuple<string, string>("IPV4ADDRESS", "The IP (IPv4) address of the machine"),
                    new Tuple<string, string>("IPV6ADDRESS", "The IP (IPv6) address of the machine"),
                    new Tuple<string, string>("QWFILENAME", "The full filename of the application"),
                    new Tuple<string, string>("QWVIEWNAME", "The name of the view"),
                    new Tuple<string, string>("QWTITLE", "The title of the application"),
                    new Tuple<string, string>("QWFIRSTDATE", "The date of the first entry for the application"),
                    new Tuple<string, string>("QWFIRSTTIME", "The time of the first entry for the application"),
                    new Tuple<string, string>("QWLASTDATE", "The date of the last entry for the application"),
                    new Tuple<string, string>("QWLASTTIME", "The time of the last entry for the application"),
                    new Tuple<string, string>("QWVERSION", "The version of Quality Window"),
                };

                // Sorting compares only the names with string.CompareTo, so the display order does
                // not follow the declaration order above.
                _values.Sort((a, b) => a.Item1.CompareTo(b.Item1));
            });

        }
        public IReadOnlyList<Tuple<string, string>> GetFilteredValues(string filter)
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetFilteredValues)).Using(timer =>
            {
                // The filter must not be null, because ToLower is called on it before the empty
                // check.
                filter = filter.ToLower();
                var sortedValues = Values;
                // An empty filter returns the cached list instance unchanged. Otherwise matching
                // is a lowercase substring test on both name and description. Example: "date"
                // keeps DATE, QWFIRSTDATE and QWLASTDATE.
                if (!string.IsNullOrEmpty(filter))
                {
                    sortedValues = sortedValues
                        .Where(v => v.Item1.ToLower().Contains(filter) || v.Item2.ToLower().Contains(filter))
                        .ToList();
                }

                return sortedValues;
            });
        }
        private readonly QWLogger _TimingLogger = new QWLogger(typeof(SystemValuesDataSource), true);
    }
}
