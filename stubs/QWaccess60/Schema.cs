// Part of the QWaccess60 stand-in (the old engine's record access library): an application's schema as the .QWT file
// holds it. A field is a [FIELD] section whose keys are the ones our view files use (NAME, TYPE, LENGTH, DECIMALS,
// RAWFIELD = variable number, RULES = rule letters, UNITS, INPUT, OUTPUT, CALC, #AVG, RANGE, POPUP, ...; a limit is
// its flag letter with the value after an F, e.g. USL=F12.5 or UCL=C); its properties are PROPERTY=name=value lines.
using System.Collections;
using System.Globalization;
using System.Runtime.CompilerServices;

namespace QWaccess60
{
    public enum OpenModes
    {
        FileReadOnly = 0,
        FileCreate = 1,
        FileUpdate = 2,
        FileQueryLoad = 4,
        FileQueryExecute = 8,
    }

    public enum DBTypes
    {
    }

    public class Field
    {
        private static readonly CultureInfo Invariant = CultureInfo.InvariantCulture;

        internal Field(IniSection section)
        {
            Section = section;
            Properties = new Properties(section);
        }

        internal IniSection Section { get; }

        public Properties Properties { get; }

        public string Name { get => GetText(); set => SetValue(value); }
        public string FieldType { get => GetText(); set => SetValue(value); }
        public int Length { get => GetInt(); set => SetValue(value); }
        public int DisplayLength { get => GetInt(); set => SetValue(value); }
        public int Decimals { get => GetInt(); set => SetValue(value); }
        public int VariableNo { get => GetInt(); set => SetValue(value); }
        public int Sample { get => GetInt(); set => SetValue(value); }
        public string Units { get => GetText(); set => SetValue(value); }
        public string Category { get => GetText(); set => SetValue(value); }
        public string XRef { get => GetText(); set => SetValue(value); }
        public string HelpFile { get => GetText(); set => SetValue(value); }
        public string InputFile { get => GetText(); set => SetValue(value); }
        public string OutputFile { get => GetText(); set => SetValue(value); }
        public string UpperCase { get => GetText(); set => SetValue(value); }
        public string Required { get => GetText(); set => SetValue(value); }
        public string FormatString { get => GetText(); set => SetValue(value); }
        public int AvgCount { get => GetInt(); set => SetValue(value); }
        public string Calculation { get => GetText(); set => SetValue(value); }
        public int Range { get => GetInt(); set => SetValue(value); }
        public int LimitMethod { get => GetInt(); set => SetValue(value); }
        public int TargetMethod { get => GetInt(); set => SetValue(value); }
        public string Relation { get => GetText(); set => SetValue(value); }
        public string ReportType { get => GetText(); set => SetValue(value); }
        public double Maximum { get => GetDouble(); set => SetValue(value); }
        public double Minimum { get => GetDouble(); set => SetValue(value); }
        public string Rules { get => GetText(); set => SetValue(value); }
        /// <summary>The popup file, or null when the field has none.</summary>
        public string Popup { get => GetText() is { Length: > 0 } popup ? popup : null; set => SetValue(value); }
        public int CompData { get => GetInt(); set => SetValue(value); }
        public int KeyID { get => GetInt(); set => SetValue(value); }
        public int Lookup { get => GetInt(); set => SetValue(value); }

        public double USL { get => LimitValue(); set => SetLimit(null, value); }
        public double UCL { get => LimitValue(); set => SetLimit(null, value); }
        public double UWL { get => LimitValue(); set => SetLimit(null, value); }
        public double TGT { get => LimitValue(); set => SetLimit(null, value); }
        public double LWL { get => LimitValue(); set => SetLimit(null, value); }
        public double LCL { get => LimitValue(); set => SetLimit(null, value); }
        public double LSL { get => LimitValue(); set => SetLimit(null, value); }
        /// <summary>B (blank), C (calculated) or F (fixed).</summary>
        public string USLflag { get => LimitFlag(); set => SetLimit(value, null); }
        public string UCLflag { get => LimitFlag(); set => SetLimit(value, null); }
        public string UWLflag { get => LimitFlag(); set => SetLimit(value, null); }
        public string TGTflag { get => LimitFlag(); set => SetLimit(value, null); }
        public string LWLflag { get => LimitFlag(); set => SetLimit(value, null); }
        public string LCLflag { get => LimitFlag(); set => SetLimit(value, null); }
        public string LSLflag { get => LimitFlag(); set => SetLimit(value, null); }

        private static string Key(string property) => property switch
        {
            nameof(FieldType) => "TYPE",
            nameof(VariableNo) => "RAWFIELD",
            nameof(UpperCase) => "UCASE",
            nameof(InputFile) => "INPUT",
            nameof(OutputFile) => "OUTPUT",
            nameof(FormatString) => "FORMAT",
            nameof(Calculation) => "CALC",
            nameof(AvgCount) => "#AVG",
            nameof(Maximum) => "MAX",
            nameof(Minimum) => "MIN",
            _ => property.ToUpperInvariant(),
        };

        private string GetText([CallerMemberName] string property = null) => Section.Get(Key(property)) ?? "";
        private int GetInt([CallerMemberName] string property = null) => int.TryParse(GetText(property), NumberStyles.Integer, Invariant, out var value) ? value : 0;
        private double GetDouble([CallerMemberName] string property = null) => double.TryParse(GetText(property), NumberStyles.Float, Invariant, out var value) ? value : 0;
        private void SetValue(object value, [CallerMemberName] string property = null) => Section.Set(Key(property), Convert.ToString(value, Invariant));

        private string LimitFlag([CallerMemberName] string property = null) => GetText(property.Substring(0, 3)) is { Length: > 0 } text ? text.Substring(0, 1).ToUpperInvariant() : "B";

        private double LimitValue([CallerMemberName] string property = null)
        {
            var text = GetText(property);
            return LimitFlag(property) == "F" && double.TryParse(text.Substring(1), NumberStyles.Float, Invariant, out var value) ? value
                : _pendingLimits.TryGetValue(property, out var pending) ? pending : 0;
        }

        // A value set while the flag is not F, kept for when the flag is set to F afterwards.
        private readonly Dictionary<string, double> _pendingLimits = new Dictionary<string, double>();

        private void SetLimit(string flag, double? value, [CallerMemberName] string property = null)
        {
            var key = property.Substring(0, 3);
            if (value.HasValue)
                _pendingLimits[key] = value.Value;
            flag = string.IsNullOrEmpty(flag) ? LimitFlag(key) : flag.Substring(0, 1).ToUpperInvariant();
            SetValue(flag == "F" ? flag + (value ?? LimitValue(key)).ToString(Invariant) : flag, key);
        }
    }

    /// <summary>The application's fields in schema order (0-based).</summary>
    public class Fields : List<Field>
    {
        public Field Add(string Name, string FieldType, int Length, int Decimals)
        {
            var field = new Field(new IniSection("FIELD")) { Name = Name, FieldType = FieldType, Length = Length, Decimals = Decimals, VariableNo = Count + 1 };
            Add(field);
            return field;
        }
    }

    public class Properties : IEnumerable
    {
        private const string Key = "PROPERTY";
        private readonly IniSection _section;

        internal Properties(IniSection section) => _section = section;

        public int Count => _section.GetAll(Key).Count();

        public void Add(string Name, string Value) => _section.Items.Add(new KeyValuePair<string, string>(Key, Name + "=" + Value));

        public void Clear() => _section.Items.RemoveAll(i => IniSection.Same(i.Key, Key));

        public IEnumerator GetEnumerator() => _section.GetAll(Key)
            .Select(p => p.IndexOf('=') < 0 ? new PropertyEntry(p, "") : new PropertyEntry(p.Substring(0, p.IndexOf('=')), p.Substring(p.IndexOf('=') + 1)))
            .GetEnumerator();
    }

    public class PropertyEntry
    {
        internal PropertyEntry(string name, string value)
        {
            Name = name;
            this.value = value;
        }

        public string Name { get; }

        public string value { get; }
    }

    /// <summary>A view of the application's views directory (.QVM: VIEW=id,name).</summary>
    public class View
    {
        public int No { get; internal set; }

        public string Name { get; internal set; }
    }

    public class Views : List<View>
    {
    }

    /// <summary>A rule the application uses ([RULES] RULE=code), as the shared rules file defines it.</summary>
    public class Rule
    {
        public string Name { get; internal set; }
        public string Cond { get; internal set; }
        public int Min { get; internal set; }
        public int Max { get; internal set; }
        public string Zone { get; internal set; }
        public string Desc1 { get; internal set; }
        public string Desc2 { get; internal set; }
        public string Desc3 { get; internal set; }
    }

    public class Rules : List<Rule>
    {
    }

    /// <summary>The filter applied to the data: the WHERE entries of the view loaded.</summary>
    public class Filter : List<FilterData>
    {
    }

    public class FilterData
    {
        /// <summary>0 none, 1 and, 2 or.</summary>
        public int AndOr { get; set; }
        public string ParBeg { get; set; }
        public int FieldNo { get; set; }
        public string Condition { get; set; }
        public string value { get; set; }
        public string ParEnd { get; set; }
    }
}
