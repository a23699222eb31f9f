// Part of the QwRep60 stand-in: a field's statistics and rule violation over one TIB selection, computed from the
// field's numeric values at the selection's positions (blank and non-numeric values left out). sd is the sample
// standard deviation (SIGMA), POPSD the population one; moving ranges are |x[i] - x[i-1]|, RANGEAVG their mean Rbar,
// RANGEUCL 3.267 Rbar and RANGESD Rbar / 1.128 (the within sigma). Calculated limits: average +- 3 sd (UCL/LCL) and
// +- 2 sd (UWL/LWL), TGT the average; control chart limits the same with the within sigma; a calculated USL/LSL is
// not computed. CP/CPU/CPL/CPK use the within sigma, PP/PPU/PPL/PPK sd, both with the current USL and LSL.
// A rule is violated when at least MIN of the last MAX points (up to the selection's end) satisfy "point COND zone":
// the zone is a limit (USL UCL UWL TARG LWL LCL LSL, their current values), AVG, +-nS (average +- n sd; "15" is 1.5),
// or PREV (the point before); R-UCL, R-AVG and R-PREV compare the moving ranges. The first violated rule, in the
// repository's rule order among the field's active rules, is the selection's RuleViolation; other zones are not
// evaluated. Statistics not in Computed below are not computed: they have no Value.
using System.Globalization;
using System.Text.RegularExpressions;

namespace QwRep60
{
    public class QWSelection
    {
        internal static readonly (int Type, string Abbreviation, string Description)[] Computed =
        {
            (1, "NUMPOINTS", "Number of points"), (2, "TARGETDEV", "Deviation of the average from target"), (3, "POPSD", "Population standard deviation"),
            (6, "RANGESD", "Standard deviation from the average moving range"), (7, "MAXVALUE", "Maximum value"), (9, "CALCUCL", "Calculated upper control limit"),
            (10, "CALCUWL", "Calculated upper warning limit"), (11, "AVERAGE", "Average"), (12, "CALCLWL", "Calculated lower warning limit"),
            (13, "CALCLCL", "Calculated lower control limit"), (15, "MINVALUE", "Minimum value"), (16, "MEDIAN", "Median"),
            (17, "OBSPPM", "Observed parts per million out of specification"), (18, "OBSPCT", "Observed percent out of specification"),
            (23, "CPK", "Cpk"), (24, "CV", "Coefficient of variation (%)"), (26, "RANGEUCL", "Moving range upper control limit"),
            (27, "RANGEAVG", "Average moving range"), (32, "SUM", "Sum"), (33, "LASTVALUE", "Last value"), (36, "CP", "Cp"),
            (37, "SIGMA", "Standard deviation"), (38, "VNO", "Variable number"), (39, "VNAME", "Variable name"), (42, "VLENGTH", "Variable length"),
            (43, "VDECIMALS", "Variable decimals"), (47, "VUSL", "Upper specification limit"), (48, "VUCL", "Upper control limit"),
            (49, "VUWL", "Upper warning limit"), (50, "VTGT", "Target"), (51, "VLWL", "Lower warning limit"), (55, "VLCL", "Lower control limit"),
            (56, "VLSL", "Lower specification limit"), (58, "VUNITS", "Variable units"), (70, "OBS_N_OSL", "Observed points out of specification"),
            (120, "CURRENT_USL", "Current upper specification limit"), (121, "CURRENT_UCL", "Current upper control limit"),
            (122, "CURRENT_UWL", "Current upper warning limit"), (123, "CURRENT_TGT", "Current target"), (124, "CURRENT_LWL", "Current lower warning limit"),
            (125, "CURRENT_LCL", "Current lower control limit"), (126, "CURRENT_LSL", "Current lower specification limit"),
            (127, "PPK", "Ppk"), (128, "PP", "Pp"), (129, "PPU", "Ppu"), (130, "PPL", "Ppl"), (131, "CPU", "Cpu"), (132, "CPL", "Cpl"),
        };

        private static readonly int[] Counts = { 1, 38, 42, 43, 70 };
        private static readonly int[] Ratios = { 17, 18, 23, 24, 36, 127, 128, 129, 130, 131, 132 };

        private readonly QWRepository _repository;
        private readonly QWDataField _field;
        private readonly int _no;

        internal QWSelection(QWRepository repository, QWDataField field, int no) => (_repository, _field, _no) = (repository, field, no);

        public QWStatistics Statistics { get; } = new();
        public QWRule RuleViolation { get; private set; }
        public QWLimitValues CalculatedLimits { get; private set; } = new();
        public QWLimitValues ControlChartLimits { get; private set; } = new();

        internal void Calculate()
        {
            var range = _repository.TibSelections[_no];
            var xs = new List<double>();
            for (int p = Math.Max(1, range.StartIndex); p <= Math.Min(_repository.RecordCount, range.EndIndex); p++)
                if (QWaccess60.Connection.TryNumber(_repository.Rows[p - 1][_field.Index - 1], out var x))
                    xs.Add(x);

            int n = xs.Count;
            double? avg = n > 0 ? xs.Average() : null;
            double? sd = n > 1 ? Math.Sqrt(xs.Sum(x => Math.Pow(x - avg.Value, 2)) / (n - 1)) : null;
            var ranges = xs.Zip(xs.Skip(1), (a, b) => Math.Abs(b - a)).ToList();
            double? rbar = ranges.Count > 0 ? ranges.Average() : null;
            double? within = rbar / 1.128;
            CalculatedLimits = Limits(avg, sd);
            ControlChartLimits = Limits(avg, within);
            var limits = _field.Limits;
            double? usl = Current(limits.USLType, limits.USL, CalculatedLimits.USL), lsl = Current(limits.LSLType, limits.LSL, CalculatedLimits.LSL);
            double? tgt = Current(limits.TGTType, limits.TGT, CalculatedLimits.TGT);
            int? outOfSpec = n > 0 && (usl != null || lsl != null) ? xs.Count(x => x > usl || x < lsl) : null;
            var sorted = xs.OrderBy(x => x).ToList();

            var values = new Dictionary<int, object>
            {
                [1] = n, [2] = avg - tgt, [3] = n > 0 ? Math.Sqrt(xs.Sum(x => Math.Pow(x - avg.Value, 2)) / n) : null, [6] = within,
                [7] = n > 0 ? xs.Max() : null, [9] = Nan(CalculatedLimits.UCL), [10] = Nan(CalculatedLimits.UWL), [11] = avg,
                [12] = Nan(CalculatedLimits.LWL), [13] = Nan(CalculatedLimits.LCL), [15] = n > 0 ? xs.Min() : null,
                [16] = n > 0 ? (sorted[(n - 1) / 2] + sorted[n / 2]) / 2 : null, [17] = 1e6 * outOfSpec / n, [18] = 100.0 * outOfSpec / n,
                [24] = avg != 0 ? 100 * sd / avg : null, [26] = 3.267 * rbar, [27] = rbar, [32] = xs.Sum(), [33] = n > 0 ? xs[n - 1] : null,
                [37] = sd, [38] = _field.VariableNo, [39] = _field.FieldName, [42] = _field.Length, [43] = _field.Decimals, [58] = _field.Units,
                [70] = outOfSpec,
            };
            var named = new[] { "USL", "UCL", "UWL", "TGT", "LWL", "LCL", "LSL" };
            var fixedTypes = new[] { 47, 48, 49, 50, 51, 55, 56 };
            for (int i = 0; i < named.Length; i++)
            {
                values[fixedTypes[i]] = Limit(limits, CalculatedLimits, named[i], fixedOnly: true);
                values[120 + i] = Limit(limits, CalculatedLimits, named[i], fixedOnly: false);
            }
            Capability(values, 131, 132, 36, 23, avg, within, usl, lsl);
            Capability(values, 129, 130, 128, 127, avg, sd, usl, lsl);

            Statistics.Values.Clear();
            foreach (var (type, _, _) in Computed)
                if (values.TryGetValue(type, out var value) && value != null)
                    Statistics.Values[type] = new QWStatistic { Value = value is double or string ? value : Convert.ToDouble(value), FormattedValue = Format(type, value) };

            var zones = new Dictionary<string, double?>(StringComparer.OrdinalIgnoreCase)
            {
                ["AVG"] = avg, ["TARG"] = tgt, ["TGT"] = tgt, ["R-UCL"] = 3.267 * rbar, ["R-AVG"] = rbar,
            };
            foreach (var name in named)
                zones[name] = Limit(limits, CalculatedLimits, name, fixedOnly: false);
            RuleViolation = _repository.Rules.FirstOrDefault(r => _field.ActiveRules.Contains(r) && Violated(r, r.Zone.StartsWith("R-", StringComparison.OrdinalIgnoreCase) ? ranges : xs, zones, avg, sd));
            Statistics.StatsInvalid = false;
        }

        private static bool Violated(QWRule rule, List<double> series, Dictionary<string, double?> zones, double? avg, double? sd)
        {
            var zone = rule.Zone ?? "";
            bool previous = zone.EndsWith("PREV", StringComparison.OrdinalIgnoreCase);
            var sigmas = Regex.Match(zone, @"^([+-])(\d+)S$", RegexOptions.IgnoreCase);
            double? reference = sigmas.Success
                ? avg + (sigmas.Groups[1].Value == "-" ? -1 : 1) * int.Parse(sigmas.Groups[2].Value) / (sigmas.Groups[2].Length > 1 ? 10.0 : 1) * sd
                : zones.TryGetValue(zone, out var value) ? value : null;
            if (!previous && (reference == null || double.IsNaN(reference.Value)))
                return false;
            int count = 0;
            for (int i = Math.Max(0, series.Count - Math.Max(1, (int)rule.Max)); i < series.Count; i++)
                if ((previous ? (i > 0 ? series[i - 1] : null) : reference) is double against && Compare(series[i], rule.Cond, against))
                    count++;
            return count >= Math.Max(1, (int)rule.Min);
        }

        private static bool Compare(double x, string condition, double against) => condition?.Trim() switch
        {
            ">" => x > against, ">=" => x >= against, "<" => x < against, "<=" => x <= against, "=" => x == against, "<>" => x != against,
            _ => false,
        };

        private static QWLimitValues Limits(double? avg, double? sigma) => avg is double a && sigma is double s
            ? new QWLimitValues { UCL = a + 3 * s, UWL = a + 2 * s, TGT = a, LWL = a - 2 * s, LCL = a - 3 * s }
            : new QWLimitValues();

        private static double? Current(QwLimitType type, double fixedValue, double calculated) => type switch
        {
            QwLimitType.QWLT_FIXED => fixedValue,
            QwLimitType.QWLT_CALCULATED => Nan(calculated),
            _ => null,
        };

        private static double? Limit(QWLimits limits, QWLimitValues calculated, string name, bool fixedOnly)
        {
            var type = (QwLimitType)typeof(QWLimits).GetProperty(name + "Type").GetValue(limits);
            if (fixedOnly && type != QwLimitType.QWLT_FIXED)
                return null;
            return Current(type, (double)typeof(QWLimits).GetProperty(name).GetValue(limits), (double)typeof(QWLimitValues).GetProperty(name).GetValue(calculated));
        }

        private static void Capability(Dictionary<int, object> values, int upper, int lower, int both, int least, double? avg, double? sigma, double? usl, double? lsl)
        {
            if (sigma is not > 0)
                return;
            values[upper] = (usl - avg) / (3 * sigma);
            values[lower] = (avg - lsl) / (3 * sigma);
            values[both] = (usl - lsl) / (6 * sigma);
            values[least] = usl != null && lsl != null ? Math.Min((double)values[upper], (double)values[lower]) : values[upper] ?? values[lower];
        }

        private static double? Nan(double value) => double.IsNaN(value) ? null : value;

        private string Format(int type, object value) => value is string text ? text
            : Convert.ToDouble(value).ToString(Counts.Contains(type) ? "F0" : Ratios.Contains(type) ? "F2" : "F" + _field.Decimals, CultureInfo.CurrentCulture);
    }
}
