/*
 * Supplies the report statistics offered for picking, loaded on first use and then cached. The
 * first read of Statistics opens a QWRepositoryWrapper on the application file and view named in
 * ComposerDialog.DocumentProperties, collects its report statistics plus one custom entry, and
 * sorts them by abbreviation. GetFilteredStatistics returns either that list or a filtered copy,
 * and both steps are timed through an ExecutionTimer.
 */
using System.Collections.Generic;
using System.Linq;
using PELTENOR.Logging;
using PELTENOR.LegacyCOM.Interop.QWRep60;

namespace PELTENOR.DocComposer.UI
{
    public class StatisticsDataSource
    {
        private List<QWStatisticWrapper> _statistics;
        private List<QWStatisticWrapper> Statistics
        {
            get
            {
                if (_statistics == null)
                {
                    LoadStatistics();
                }

                return _statistics;
            }
        }
        private void LoadStatistics()
        {
            new ExecutionTimer(_TimingLogger, nameof(LoadStatistics)).Using((timer) =>
            {
                _statistics = new List<QWStatisticWrapper>();
                using (QWRepositoryWrapper repo = new QWRepositoryWrapper())
                {
                    var documentProperties = ComposerDialog.DocumentProperties;

                    repo.Initialize(documentProperties.ApplicationFileName);
                    repo.LoadView(documentProperties.ViewName);

                    _statistics.AddRange(repo.GetReportStatistics());

                    AddCustomStatistics();

                    _statistics.Sort((a,b) => a.Abbreviation.CompareTo(b.Abbreviation));
                }
            });
        }

        private void AddCustomStatistics()
        {
            _statistics.Add(new QWStatisticWrapper() { Abbreviation = "V_Property", Description = "Custom variable property" });
        }

        public IReadOnlyList<QWStatisticWrapper> GetFilteredStatistics(string filter)
        {
            return new ExecutionTimer(_TimingLogger, nameof(GetFilteredStatistics)).Using(timer =>
            {
                // The filter must not be null, because ToLower is called on it.
                filter = filter.ToLower();
                // Reading Statistics forces the load, which the filter branch below needs because
                // it reads the _statistics field directly.
                var sortedStatistics = Statistics;
                // An empty filter returns the cached list itself. Otherwise a new list keeps
                // entries whose abbreviation or description contains the filter, ignoring case;
                // for example, "Prop" matches V_Property.
                if (!string.IsNullOrEmpty(filter))
                {
                    sortedStatistics = _statistics
                        .Where(v => v.Abbreviation.ToLower().Contains(filter) || v.Description.ToLower().Contains(filter))
                        .ToList();
                }

                return sortedStatistics;
            });
        }
        private readonly QWLogger _TimingLogger = new QWLogger(typeof(StatisticsDataSource), true);
    }
}
