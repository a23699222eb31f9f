// Stands in for QwRep60.QWRepository of the old engine's QwRep60 COM library (not available here): the records a
// QWSelect60.QWselect selected (Refresh fills it), their fields with limits and active rules, two TIB selections
// (position ranges, both the whole set after a fill) with the statistics and the rule violation of each field
// over each selection (CalcStatistics, see QWSelection).
using System.Collections;
using System.Globalization;
using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("QWSelect60")]

namespace QwRep60
{
    /// <summary>
    /// 018 declares QwLimitType and the property interfaces as embedded interop types (TypeIdentifier); compiled here
    /// with this local attribute of the same name, they are ordinary public types that the callers can see.
    /// </summary>
    internal sealed class TypeIdentifierAttribute : Attribute
    {
        public TypeIdentifierAttribute() { }
        public TypeIdentifierAttribute(string scope, string identifier) { }
    }

    public class QWRepository
    {
        internal List<int> RecordNos { get; } = new();
        internal List<string[]> Rows { get; } = new();

        public QWRepository() => TibSelections = new QWTibSelections(this);

        public QWDataFields Fields { get; } = new();
        public QWRules Rules { get; } = new();
        public QWTibSelections TibSelections { get; }
        public int RecordCount => Rows.Count;
        public int CurrentRecord { get; set; }
        public int CurrentField { get; set; }
        public string DateFormat { get; set; } = "";
        public string TimeFormat { get; set; } = "";
        public bool ShowPopupKey { get; set; }

        /// <summary>The data-file record number of a (1-based) position.</summary>
        public int this[int position] => RecordNos[position - 1];

        /// <summary>The statistics this stand-in computes.</summary>
        public IEnumerable<QWStatProp> StatProps => QWSelection.Computed.Select(s => new QWStatProp { StatType = s.Type, Abbreviation = s.Abbreviation, Description = s.Description, Enabled = true });

        public void Clear() => Load(new List<QWDataField>(), new List<QWRule>(), new List<int>(), new List<string[]>());

        /// <summary>A field's value at a position: dates in the field's format, numbers with its decimals.</summary>
        public string GetFormattedData(int position, int column)
        {
            var field = Fields[column];
            var text = Rows[position - 1][column - 1] ?? "";
            if (field.FieldType == "D" && field.FormatString.Length > 0 &&
                (DateTime.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.None, out var date) || DateTime.TryParse(text, out date)))
                return date.ToString(field.FormatString, CultureInfo.InvariantCulture);
            if (field.IsNumeric && QWaccess60.Connection.TryNumber(text, out var number))
                return number.ToString("F" + field.Decimals, CultureInfo.CurrentCulture);
            return text;
        }

        public void CalcStatistics(short field, short selection) => Fields[field].Selections[selection].Calculate();

        internal void Load(List<QWDataField> fields, List<QWRule> rules, List<int> recordNos, List<string[]> rows)
        {
            Fields.Clear();
            Fields.AddRange(fields);
            Rules.Clear();
            Rules.AddRange(rules);
            RecordNos.Clear();
            RecordNos.AddRange(recordNos);
            Rows.Clear();
            Rows.AddRange(rows);
            foreach (var field in fields)
                field.Selections = new QWSelections { new QWSelection(this, field, 1), new QWSelection(this, field, 2) };
            for (int i = 1; i <= 2; i++)
            {
                TibSelections[i].StartIndex = 1;
                TibSelections[i].EndIndex = rows.Count;
            }
            CurrentRecord = rows.Count > 0 ? 1 : 0;
        }

        internal void Invalidate(int selection)
        {
            foreach (var field in Fields)
                if (field.Selections != null)
                    field.Selections[selection].Statistics.StatsInvalid = true;
        }
    }

    /// <summary>The repository's fields (1-based).</summary>
    public class QWDataFields : List<QWDataField>
    {
        public new QWDataField this[int index] => base[index - 1];
    }

    public class QWDataField
    {
        private readonly QWaccess60.Field _source;
        private string _formatString;

        internal QWDataField(QWaccess60.Field source, int index, int variableNo, string fieldName, QWRules activeRules)
        {
            _source = source;
            Index = index;
            VariableNo = variableNo;
            FieldName = fieldName;
            ActiveRules = activeRules;
            Limits = new QWLimits(source);
            Properties = new PropertyCollection(source.Properties.Cast<QWaccess60.PropertyEntry>().Select(p => new PropertyEntry { Name = p.Name, Value = p.value }));
        }

        /// <summary>The field's position in the repository (1-based).</summary>
        public int Index { get; }
        /// <summary>The application variable the field shows.</summary>
        public int VariableNo { get; }
        public string FieldName { get; }
        /// <summary>The schema's type letter (D, T, P, L, N, A, C, R).</summary>
        public string FieldType => _source.FieldType;
        public string FormatString { get => _formatString ?? _source.FormatString; set => _formatString = value; }
        public string Required => _source.Required;
        public int Range => _source.Range;
        public string Units => _source.Units;
        public int Sample => _source.Sample;
        public int Decimals => _source.Decimals;
        public string UpperCase => _source.UpperCase;
        public double MaximumValue => _source.Maximum;
        public double MinimumValue => _source.Minimum;
        public int Length => _source.Length;
        public string HelpFile => _source.HelpFile;
        public string Popup => _source.Popup;
        public int KeyID => _source.KeyID;
        public int CompData => _source.CompData;
        public int Lookup => _source.Lookup;
        public string InputFile => _source.InputFile;
        public string OutputFile => _source.OutputFile;
        public int AvgCount => _source.AvgCount;
        public string Calculation => _source.Calculation;
        public PropertyCollection Properties { get; }
        public QWLimits Limits { get; }
        public QWRules ActiveRules { get; }
        public QWSelections Selections { get; internal set; }

        internal bool IsNumeric => FieldType is "N" or "A" or "C" or "R";
    }

    /// <summary>A field's limits as its schema gives them.</summary>
    public class QWLimits
    {
        internal QWLimits(QWaccess60.Field field)
        {
            (USL, USLType) = (field.USL, Type(field.USLflag));
            (UCL, UCLType) = (field.UCL, Type(field.UCLflag));
            (UWL, UWLType) = (field.UWL, Type(field.UWLflag));
            (TGT, TGTType) = (field.TGT, Type(field.TGTflag));
            (LWL, LWLType) = (field.LWL, Type(field.LWLflag));
            (LCL, LCLType) = (field.LCL, Type(field.LCLflag));
            (LSL, LSLType) = (field.LSL, Type(field.LSLflag));
        }

        public double USL { get; }
        public double UCL { get; }
        public double UWL { get; }
        public double TGT { get; }
        public double LWL { get; }
        public double LCL { get; }
        public double LSL { get; }
        public QwLimitType USLType { get; }
        public QwLimitType UCLType { get; }
        public QwLimitType UWLType { get; }
        public QwLimitType TGTType { get; }
        public QwLimitType LWLType { get; }
        public QwLimitType LCLType { get; }
        public QwLimitType LSLType { get; }

        private static QwLimitType Type(string flag) => flag switch { "F" => QwLimitType.QWLT_FIXED, "C" => QwLimitType.QWLT_CALCULATED, _ => QwLimitType.QWLT_BLANK };
    }

    /// <summary>Limit values worked out from a selection's statistics (NaN where not computed).</summary>
    public class QWLimitValues
    {
        public double USL { get; internal set; } = double.NaN;
        public double UCL { get; internal set; } = double.NaN;
        public double UWL { get; internal set; } = double.NaN;
        public double TGT { get; internal set; } = double.NaN;
        public double LWL { get; internal set; } = double.NaN;
        public double LCL { get; internal set; } = double.NaN;
        public double LSL { get; internal set; } = double.NaN;
    }

    /// <summary>A rule (the shared rules file's CODE, MIN, MAX, COND, ZONE).</summary>
    public class QWRule
    {
        public string Name { get; internal set; }
        public double Min { get; internal set; }
        public double Max { get; internal set; }
        public string Cond { get; internal set; }
        public string Zone { get; internal set; }
    }

    /// <summary>Rules (1-based).</summary>
    public class QWRules : List<QWRule>
    {
        public new QWRule this[int index] => base[index - 1];
    }

    /// <summary>A range of positions the statistics are taken over.</summary>
    public class QWTibSelection
    {
        private readonly QWRepository _repository;
        private readonly int _no;
        private int _startIndex, _endIndex;

        internal QWTibSelection(QWRepository repository, int no) => (_repository, _no) = (repository, no);

        public int StartIndex { get => _startIndex; set { _startIndex = value; _repository.Invalidate(_no); } }
        public int EndIndex { get => _endIndex; set { _endIndex = value; _repository.Invalidate(_no); } }
    }

    /// <summary>The two TIB selections (1-based).</summary>
    public class QWTibSelections
    {
        private readonly QWTibSelection[] _selections;

        internal QWTibSelections(QWRepository repository) => _selections = new[] { new QWTibSelection(repository, 1), new QWTibSelection(repository, 2) };

        public QWTibSelection this[int index] => _selections[index - 1];
    }

    /// <summary>A field's selections (1-based).</summary>
    public class QWSelections : List<QWSelection>
    {
        public new QWSelection this[int index] => base[index - 1];
    }

    public class QWStatistics
    {
        internal Dictionary<int, QWStatistic> Values { get; } = new();

        /// <summary>True until CalcStatistics has computed them for the selection's current range.</summary>
        public bool StatsInvalid { get; internal set; } = true;

        /// <summary>A statistic (a qwDataStatTypeConstants value); one not computed has no Value and an empty FormattedValue.</summary>
        public QWStatistic this[object statistic] => Values.TryGetValue(Convert.ToInt32(statistic), out var value) ? value : new QWStatistic();
    }

    public class QWStatistic
    {
        public object Value { get; internal set; }
        public string FormattedValue { get; internal set; } = "";
    }

    public class QWStatProp
    {
        public int StatType { get; internal set; }
        public string Abbreviation { get; internal set; }
        public string Description { get; internal set; }
        public bool Enabled { get; internal set; }
    }

    public class PropertyEntry : _PropertyEntry
    {
        public string Name { get; internal set; }
        public string Value { get; set; }
    }

    public class PropertyCollection : _PropertyCollection
    {
        private readonly List<PropertyEntry> _entries;

        internal PropertyCollection(IEnumerable<PropertyEntry> entries) => _entries = entries.ToList();

        public IEnumerator GetEnumerator() => _entries.GetEnumerator();
    }
}
