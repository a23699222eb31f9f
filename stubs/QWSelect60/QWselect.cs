// Stands in for QWSelect60.QWselect of the old engine's QWSelect60 COM library (not available here): opens an
// application (Filename, Initialize; QWaccess is its QWaccess60.Connection), loads a view (LoadView; an empty name is
// the base data set: every variable, no filter) from the view's template (.V<n> / .QVM6.V<n>: [FIELD] RAWFIELD, NAME,
// STATISTIC; [FILTERING] WHERE="AND","(","3",">","5",")"; [SELECTION] FROMDATETIME/TODATETIME; [OPTIONS]
// SUMMARIZEDBY, SUMCALCALARMS) and fills a QwRep60.QWRepository with the records that are not deleted and pass the
// view's date range and WHERE filter (Refresh). The filter's conditions are = <> > >= < <= (numbers compared as
// numbers, other text without case); AND and OR go from left to right, brackets group; a prompt ("?") not answered
// passes every record. The other selection options and sorting are not applied (records stay in file order), and a
// summarized view (SumBy not 0) is not computed: Refresh refuses it.
using System.Globalization;
using QWaccess60;
using QwRep60;

namespace QWSelect60
{
    /// <summary>
    /// 018 declares _QWselect as an embedded interop type (TypeIdentifier); compiled here with this local attribute of
    /// the same name, it is an ordinary public interface that the callers can see.
    /// </summary>
    internal sealed class TypeIdentifierAttribute : Attribute
    {
    }

    public class QWselect : _QWselect
    {
        private const string StampFormat = "yyyy-MM-dd HH:mm:ss";
        private DateTime? _from, _to;

        public object DisplayPacifier { get; set; }
        public WhereTypes Where { get; } = new();
        public ResultFieldTypes ResultField { get; } = new();
        public object Filename { get; set; }
        public dynamic SumBy { get; set; } = 0;
        public bool SumByCalculateAlarms { get; set; }
        public object CurrentViewName { get; set; } = "";
        public string UserIdentification { get; set; }
        public object QWaccess { get; set; }

        private Connection Application => QWaccess as Connection ?? throw new InvalidOperationException("No application is open: call Initialize first.");

        public void Initialize(bool RunFromQW = false)
        {
            // Open for update: data entry (004) writes the record it edits through this connection.
            var connection = new Connection { OpenMode = QWaccess60.OpenModes.FileUpdate };
            connection.OpenFile(Filename);
            QWaccess = connection;
            LoadView("");
        }

        void _QWselect.LoadView(ref string ViewName) => LoadView(ViewName);

        public void LoadView(string ViewName)
        {
            var connection = Application;
            Where.Clear();
            ResultField.Clear();
            _from = _to = null;
            SumBy = 0;
            SumByCalculateAlarms = false;
            CurrentViewName = "";
            if (string.IsNullOrEmpty(ViewName))
            {
                for (int i = 0; i < connection.Fields.Count; i++)
                    ResultField.Add(new ResultFieldType { QWfield = connection.Fields[i], RawField = i + 1, Name = connection.Fields[i].Name });
                return;
            }

            connection.LoadViewsDirectory();
            var view = connection.Views.FirstOrDefault(v => string.Equals(v.Name, ViewName, StringComparison.OrdinalIgnoreCase))
                ?? throw new ArgumentException($"The application has no view '{ViewName}'.", nameof(ViewName));
            var template = Ini.Read(connection.ViewTemplate(view.No));
            var selection = template.Find("SELECTION");
            _from = Stamp(selection?.Get("FROMDATETIME"));
            _to = Stamp(selection?.Get("TODATETIME"));
            var options = template.Find("OPTIONS");
            SumBy = int.TryParse(options?.Get("SUMMARIZEDBY"), out var sumBy) ? sumBy : 0;
            SumByCalculateAlarms = options?.Get("SUMCALCALARMS") is "1" or "True" or "true";
            foreach (var where in template.Find("FILTERING")?.GetAll("WHERE") ?? Enumerable.Empty<string>())
            {
                var parts = where.Split(',').Select(p => p.Trim().Trim('"')).Concat(Enumerable.Repeat("", 6)).ToArray();
                Where.Add(new WhereType
                {
                    AndOr = parts[0].ToUpperInvariant() switch { "AND" => 1, "OR" => 2, _ => 0 },
                    Par1 = parts[1], Variable = int.Parse(parts[2], CultureInfo.InvariantCulture), Condition = parts[3], Value = parts[4], Par2 = parts[5],
                });
            }
            foreach (var field in template.Where(s => IniSection.Same(s.Name, "FIELD")))
            {
                int raw = int.Parse(field.Get("RAWFIELD"), CultureInfo.InvariantCulture);
                ResultField.Add(new ResultFieldType
                {
                    QWfield = connection.Fields[raw - 1], RawField = raw, Name = field.Get("NAME") ?? connection.Fields[raw - 1].Name,
                    Statistic = int.TryParse(field.Get("STATISTIC"), out var statistic) ? statistic : 0,
                });
            }
            CurrentViewName = view.Name;
        }

        void _QWselect.Refresh(ref QWRepository DataSource, ref bool FireEvent) => Refresh(DataSource);

        private void Refresh(QWRepository repository)
        {
            if (Convert.ToInt32(SumBy) != 0)
                throw new NotSupportedException("A summarized view is not computed by the QWSelect60 stand-in.");
            var connection = Application;
            connection.Filter.Clear();
            connection.Filter.AddRange(Where.Select(w => new FilterData { AndOr = w.AndOr, ParBeg = w.Par1, FieldNo = w.Variable, Condition = w.Condition, value = w.Value, ParEnd = w.Par2 }));

            var records = new List<int>();
            var rows = new List<string[]>();
            for (int no = 1; no <= connection.RecordCount; no++)
            {
                connection.GetRecord(no);
                var stamp = DateTime.FromOADate((double)connection[0]);
                if (connection.Deleted || stamp < _from || stamp > _to || !Passes(connection))
                    continue;
                records.Add(no);
                rows.Add(ResultField.Select(f => Convert.ToString(connection[f.RawField])).ToArray());
            }
            var rules = connection.Rules.Select(r => new QWRule { Name = r.Name, Min = r.Min, Max = r.Max, Cond = r.Cond, Zone = r.Zone }).ToList();
            var fields = ResultField.Select((f, i) => new QWDataField(f.QWfield, i + 1, f.RawField, f.Name, ActiveRules(rules, f.QWfield.Rules))).ToList();
            repository.Load(fields, rules, records, rows);
        }

        public void ReleaseObject() => (QWaccess as Connection)?.CloseFile();

        /// <summary>The rules a field's RULES letters name: A the first of the application's rules, B the second, ...</summary>
        private static QWRules ActiveRules(List<QWRule> rules, string letters)
        {
            var active = new QWRules();
            active.AddRange(letters.ToUpperInvariant().Where(c => c >= 'A' && c - 'A' < rules.Count).Select(c => rules[c - 'A']));
            return active;
        }

        private bool Passes(Connection record)
        {
            var tokens = new List<object>();
            for (int i = 0; i < Where.Count; i++)
            {
                var where = Where[i];
                if (i > 0)
                    tokens.Add(where.AndOr == 2 ? "OR" : "AND");
                tokens.AddRange((where.Par1 ?? "").Where(c => c == '(').Select(c => (object)"("));
                tokens.Add(Test(Convert.ToString(record[where.Variable]), where.Condition, where.Value ?? ""));
                tokens.AddRange((where.Par2 ?? "").Where(c => c == ')').Select(c => (object)")"));
            }
            int at = 0;
            return tokens.Count == 0 || Expression(tokens, ref at);
        }

        private static bool Expression(List<object> tokens, ref int at)
        {
            bool value = Term(tokens, ref at);
            while (at < tokens.Count && tokens[at] is "AND" or "OR")
            {
                bool or = tokens[at++] is "OR";
                bool right = Term(tokens, ref at);
                value = or ? value || right : value && right;
            }
            return value;
        }

        private static bool Term(List<object> tokens, ref int at)
        {
            if (tokens[at] is not "(")
                return (bool)tokens[at++];
            at++;
            bool value = Expression(tokens, ref at);
            if (at < tokens.Count && tokens[at] is ")")
                at++;
            return value;
        }

        private static bool Test(string value, string condition, string against)
        {
            if (against.Trim() == "?")
                return true;
            int order = Connection.TryNumber(value, out var x) && Connection.TryNumber(against, out var y) ? x.CompareTo(y) : string.Compare(value.Trim(), against.Trim(), StringComparison.OrdinalIgnoreCase);
            return condition?.Trim() switch
            {
                "=" => order == 0, "<>" => order != 0, ">" => order > 0, ">=" => order >= 0, "<" => order < 0, "<=" => order <= 0,
                _ => throw new NotSupportedException($"The filter condition '{condition}' is not applied by the QWSelect60 stand-in."),
            };
        }

        private static DateTime? Stamp(string text) => DateTime.TryParseExact(text, StampFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out var stamp) ? stamp : null;
    }

    public class WhereTypes : List<WhereType>
    {
    }

    /// <summary>A WHERE entry of the view: AndOr 0 none, 1 and, 2 or.</summary>
    public class WhereType
    {
        public int AndOr { get; set; }
        public string Par1 { get; set; }
        public int Variable { get; set; }
        public string Condition { get; set; }
        public string Value { get; set; }
        public string Par2 { get; set; }
    }

    public class ResultFieldTypes : List<ResultFieldType>
    {
    }

    /// <summary>A column of the view: the application variable (RawField, QWfield) and the statistic it shows.</summary>
    public class ResultFieldType
    {
        public Field QWfield { get; internal set; }
        public int RawField { get; internal set; }
        public int Statistic { get; set; }
        internal string Name { get; set; }
    }
}
