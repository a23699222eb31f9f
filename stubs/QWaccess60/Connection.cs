// Stands in for QWaccess60.Connection of the old engine's record access library (COM, not available here): opens an
// application (its .QWT schema, INI text), reads and writes its records, its views directory (.QVM) and view
// templates, recalculates calculated fields and writes the transaction log.
// The data file (.QWD/.QWD6, binary in the real library) is the stand-in's own plain text: one record a line,
// UTF-8, the parts separated by tabs: the record's date and time (yyyy-MM-dd HH:mm:ss, read as value 0), then the
// value of each variable in schema order; a deleted record's line starts with '*'. The transaction log (the
// application's LOGFILE, else .QWA) gets one tab-separated line an entry: time, action, record, user, the old
// values, "=>", the new values. Rule definitions come from the shared rules file ([SYSTEM] RULESFILE of
// QW6/QW6SHARED.IQW in the machine's configuration folder: QW_CONFIG_DIR, else CommonApplicationData/Lorvilor).
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Text;

namespace QWaccess60
{
    /// <summary>
    /// The application's header ([GENERAL], [FILE], [LASTEDIT] of the .QWT). A property's key is its name in capitals
    /// (e.g. TITLE, LOCKVAR, ATTRWEIGHTDESC); RecordLen is [FILE] RECORDLEN and LastEditUser [LASTEDIT] QWUSER.
    /// </summary>
    public class ConnectionHeader
    {
        private static readonly CultureInfo Invariant = CultureInfo.InvariantCulture;

        internal List<IniSection> Sections { get; set; } = new();

        internal IniSection Section(string name)
        {
            var section = Sections.Find(name);
            if (section == null)
                Sections.Add(section = new IniSection(name));
            return section;
        }

        public string Title { get => GetText(); set => SetValue(value); }
        public double Version { get => GetDouble(); set => SetValue(value); }
        public int Annotate1 { get => GetInt(); set => SetValue(value); }
        public int Annotate2 { get => GetInt(); set => SetValue(value); }
        public int AttrDowntime { get => GetInt(); set => SetValue(value); }
        public int AttrWeight { get => GetInt(); set => SetValue(value); }
        public string AttrWeightDesc { get => GetText(); set => SetValue(value); }
        public int AttrUnits { get => GetInt(); set => SetValue(value); }
        public string AttrUnitsDesc { get => GetText(); set => SetValue(value); }
        public string AttrFreqDesc { get => GetText(); set => SetValue(value); }
        public double AttrInterval { get => GetDouble(); set => SetValue(value); }
        public string AttrIntervalDesc { get => GetText(); set => SetValue(value); }
        public string AttrIntervalTime { get => GetText(); set => SetValue(value); }
        public int AttrNormal { get => GetInt(); set => SetValue(value); }
        public string AttrNormalDesc { get => GetText(); set => SetValue(value); }
        public int Xaxis { get => GetInt(); set => SetValue(value); }
        public int autoNumber { get => GetInt(); set => SetValue(value); }
        public string SQL { get => GetText(); set => SetValue(value); }
        public string Connection { get => GetText(); set => SetValue(value); }
        public DBTypes DBType { get => (DBTypes)GetInt(); set => SetValue((int)value); }
        public string HelpFile { get => GetText(); set => SetValue(value); }
        public int History { get => GetInt(); set => SetValue(value); }
        public int LimitMax { get => GetInt(); set => SetValue(value); }
        public int LimitMin { get => GetInt(); set => SetValue(value); }
        public int LimitPercent { get => GetInt(); set => SetValue(value); }
        public int LockVar { get => GetInt(); set => SetValue(value); }
        public string LogFile { get => GetText(); set => SetValue(value); }
        public string PostProcess { get => GetText(); set => SetValue(value); }
        public string PreProcess { get => GetText(); set => SetValue(value); }
        public int SecVariable { get => GetInt(); set => SetValue(value); }
        public string SecLevel { get => GetText(); set => SetValue(value); }
        public int Screens { get => GetInt(); set => SetValue(value); }
        public bool ShowMessageLog { get => GetText() is "1" or "Y" || GetText().Equals("true", StringComparison.OrdinalIgnoreCase); set => SetValue(value ? 1 : 0); }
        public string LastEditUser { get => GetText(); set => SetValue(value); }
        public int RecordLen { get => GetInt(); set => SetValue(value); }

        private static (string Section, string Key) Where(string property) => property switch
        {
            nameof(RecordLen) => ("FILE", "RECORDLEN"),
            nameof(LastEditUser) => ("LASTEDIT", "QWUSER"),
            _ => ("GENERAL", property.ToUpperInvariant()),
        };

        private string GetText([CallerMemberName] string property = null) => Sections.Find(Where(property).Section)?.Get(Where(property).Key) ?? "";
        private int GetInt([CallerMemberName] string property = null) => int.TryParse(GetText(property), NumberStyles.Integer, Invariant, out var value) ? value : 0;
        private double GetDouble([CallerMemberName] string property = null) => double.TryParse(GetText(property), NumberStyles.Float, Invariant, out var value) ? value : 0;
        private void SetValue(object value, [CallerMemberName] string property = null) => Section(Where(property).Section).Set(Where(property).Key, Convert.ToString(value, Invariant));
    }

    public class Connection : ConnectionHeader
    {
        private const string StampFormat = "yyyy-MM-dd HH:mm:ss";
        private static readonly CultureInfo Invariant = CultureInfo.InvariantCulture;

        private sealed class Record
        {
            public string[] Values;
            public bool Deleted;

            public Record Copy() => new() { Values = (string[])Values.Clone(), Deleted = Deleted };
        }

        private readonly List<Record> _records = new();
        private Record _buffer;
        private string _fileName;
        private int _position;
        private bool _changed;
        private bool _flushBuffers = true;

        public OpenModes OpenMode { get; set; }
        public Fields Fields { get; } = new();
        public Views Views { get; } = new();
        public Rules Rules { get; } = new();
        public Filter Filter { get; } = new();
        public bool CalcStatistics { get; set; }
        public bool CheckDatesBeforeWrite { get; set; }
        public bool Debug { get; set; }
        public bool OpenAppend { get; set; }
        public string Password { get; set; }
        /// <summary>The folder of the companion files (index, log, views) when not the schema's own; the data file stays beside the schema.</summary>
        public string FilePathOverride { get; set; }
        public int RecordID { get; set; }
        public int RecordNo { get; private set; }
        public int RecordCount => _records.Count;
        public bool LastReadOperationGood { get; private set; }
        /// <summary>After SetupReCalc: 0 no calculated fields, 1 they use the record only, 2 they reach back to earlier records.</summary>
        public int ReCalcMaxBack { get; private set; }
        public int DefaultView { get; private set; }
        public int BegDateRecord => RecordCount > 0 ? 1 : 0;
        public int EndDateRecord => RecordCount;
        public string FileName => _fileName;
        public string FilePath => Path.GetDirectoryName(_fileName);

        /// <summary>Writes the records put while false once set back to true.</summary>
        public bool FlushBuffers
        {
            get => _flushBuffers;
            set
            {
                _flushBuffers = value;
                if (value && _changed)
                    WriteData();
            }
        }

        public bool Deleted
        {
            get => Buffer.Deleted;
            set => Buffer.Deleted = value;
        }

        /// <summary>The current record's line (UTF-16), as the data file holds it.</summary>
        public byte[] RecBuffer
        {
            get => Encoding.Unicode.GetBytes(Line(Buffer));
            set => _buffer = Parse(Encoding.Unicode.GetString(value));
        }

        /// <summary>A value of the current record: 0 its date and time (an OLE Automation date), 1.. a variable (or its name).</summary>
        [IndexerName("value")]
        public object this[object index]
        {
            get
            {
                int i = Position(index);
                var text = i < Buffer.Values.Length ? Buffer.Values[i] ?? "" : "";
                if (i > 0)
                    return text;
                return DateTime.TryParseExact(text, StampFormat, Invariant, DateTimeStyles.None, out var stamp) ? stamp.ToOADate() : 0d;
            }
            set
            {
                int i = Position(index);
                if (i >= Buffer.Values.Length)
                    Array.Resize(ref Buffer.Values, i + 1);
                Buffer.Values[i] = i > 0 ? (value is IFormattable f ? f.ToString(null, Invariant) : Convert.ToString(value))
                    : (value is double oa ? DateTime.FromOADate(oa) : Convert.ToDateTime(value, Invariant)).ToString(StampFormat, Invariant);
            }
        }

        private Record Buffer => _buffer ??= NewRecord();

        private OpenModes Mode => (OpenModes)((int)OpenMode & 3);

        public void OpenFile(object FileName)
        {
            var name = Convert.ToString(FileName);
            if (string.IsNullOrEmpty(name))
                throw new ArgumentNullException(nameof(FileName));
            var extension = Path.GetExtension(name).ToUpperInvariant();
            _fileName = Path.GetFullPath(extension.StartsWith(".QWD") ? Path.ChangeExtension(name, ".QWT" + extension.Substring(4)) : name);
            _records.Clear();
            _buffer = null;
            RecordNo = _position = 0;
            _changed = false;
            if (Mode == OpenModes.FileCreate)
            {
                UpdateQWT();
                if (!File.Exists(DataPath))
                    File.WriteAllText(DataPath, "");
                return;
            }
            if (!File.Exists(_fileName))
                throw new FileNotFoundException("Application file not found.", _fileName);

            Sections = Ini.Read(_fileName);
            if (Sections.Find("GENERAL") == null)
                throw new System.Runtime.InteropServices.COMException("Not an application file: " + _fileName);
            Fields.Clear();
            Fields.AddRange(Sections.Where(s => IniSection.Same(s.Name, "FIELD")).Select(s => new Field(s)));
            Sections.RemoveAll(s => IniSection.Same(s.Name, "FIELD"));
            LoadRules();
            LoadViewsDirectory();
            if (File.Exists(DataPath))
                _records.AddRange(File.ReadAllLines(DataPath, Encoding.UTF8).Where(l => l.Length > 0).Select(Parse));
        }

        public void OpenDataFile(string FileName) => OpenFile(FileName);

        public void OpenDataFileAsReadOnly()
        {
            CloseFile();
            OpenMode = OpenModes.FileReadOnly;
            OpenFile(_fileName);
        }

        public void CloseFile()
        {
            if (_changed && Mode != OpenModes.FileReadOnly)
                WriteData();
        }

        /// <summary>Forgets the file, its schema and its records.</summary>
        public void Reset()
        {
            _fileName = null;
            Sections = new List<IniSection>();
            Fields.Clear();
            Views.Clear();
            Rules.Clear();
            Filter.Clear();
            _records.Clear();
            _buffer = null;
            _changed = false;
        }

        /// <summary>Writes the schema (header and fields) to the .QWT.</summary>
        public void UpdateQWT()
        {
            Section("FILE").Set("FIELDS", Fields.Count.ToString(Invariant));
            if (RecordLen == 0)
                RecordLen = Fields.Sum(f => f.Length);
            Section("LASTEDIT").Set("DATETIME", DateTime.Now.ToString(StampFormat, Invariant));
            Section("LASTEDIT").Set("WORKSTATION", Environment.MachineName);
            Ini.Write(_fileName, Sections.Concat(Fields.Select(f => f.Section)));
        }

        public void LoadViewsDirectory()
        {
            Views.Clear();
            var directory = ReadPath("QVM");
            var views = File.Exists(directory) ? Ini.Read(directory).Find("VIEWS") : null;
            DefaultView = int.TryParse(views?.Get("DEFAULT"), out var defaultView) ? defaultView : 0;
            foreach (var view in views?.GetAll("VIEW") ?? Enumerable.Empty<string>())
                if (view.IndexOf(',') > 0 && int.TryParse(view.Substring(0, view.IndexOf(',')), out var no))
                    Views.Add(new View { No = no, Name = view.Substring(view.IndexOf(',') + 1).Trim() });
        }

        /// <summary>A view template's output fields, or null when the view has no template.</summary>
        public QWtool60.View GetView(string ViewNo)
        {
            var template = ViewTemplate(int.Parse(ViewNo, Invariant));
            if (!File.Exists(template))
                return null;
            var view = new QWtool60.View();
            var recordset = new QWtool60.Recordset();
            foreach (var field in Ini.Read(template).Where(s => IniSection.Same(s.Name, "FIELD")))
                recordset.Fields.Add(field.Get("NAME"), field.Get("TYPE"), int.TryParse(field.Get("LENGTH"), out var length) ? length : 0, int.TryParse(field.Get("DECIMALS"), out var decimals) ? decimals : 0);
            view.Recordsets.Add(recordset);
            return view;
        }

        public void InitRecord() => _buffer = NewRecord();

        public void GetRecord(object RecNo = null)
        {
            int no = RecNo == null ? RecordID : Convert.ToInt32(RecNo, Invariant);
            LastReadOperationGood = no >= 1 && no <= _records.Count;
            if (!LastReadOperationGood)
                return;
            _buffer = _records[no - 1].Copy();
            RecordNo = RecordID = _position = no;
        }

        public bool TryGetRecord(int RecNo, short Retries)
        {
            GetRecord(RecNo);
            return LastReadOperationGood;
        }

        public void SeekFirst() => _position = 0;

        public void SeekLast() => _position = _records.Count + 1;

        public bool TryGetNext(short Retries) => Step(1);

        public bool TryGetPrev(short Retries) => Step(-1);

        /// <summary>Writes the current record: 0 (or a number past the end) appends it, a record number replaces that record.</summary>
        public void PutRecord(object RecNo)
        {
            if (Mode == OpenModes.FileReadOnly)
                throw new InvalidOperationException($"{_fileName} is open read-only.");
            int no = Convert.ToInt32(RecNo, Invariant);
            var record = Buffer.Copy();
            if (string.IsNullOrWhiteSpace(record.Values[0]))
                record.Values[0] = DateTime.Now.ToString(StampFormat, Invariant);
            int previous = (no < 1 || no > _records.Count ? _records.Count : no - 1) - 1;
            if (CheckDatesBeforeWrite && previous >= 0 && string.CompareOrdinal(record.Values[0], _records[previous].Values[0]) < 0)
                throw new InvalidOperationException($"The record's date {record.Values[0]} is before the previous record's {_records[previous].Values[0]}.");
            if (no < 1 || no > _records.Count)
            {
                _records.Add(record);
                no = _records.Count;
            }
            else
            {
                _records[no - 1] = record;
            }
            RecordNo = RecordID = _position = no;
            _changed = true;
            if (FlushBuffers)
                WriteData();
        }

        public void SetupReCalc(int RecordNo)
        {
            var calculations = Fields.Where(f => f.FieldType == "C" && f.Calculation.Length > 0).Select(f => f.Calculation.ToUpperInvariant()).ToList();
            ReCalcMaxBack = calculations.Any(c => c.Contains("@M") || c.Contains("@TIMEDIFF")) ? 2 : calculations.Count > 0 ? 1 : 0;
        }

        public void ReCalcRecord(int RecordNo) => ReCalcRecordSlow(RecordNo);

        /// <summary>
        /// Recalculates the current record's calculated fields (arithmetic on V## and numbers, and the functions Formula
        /// knows); a field whose formula uses anything else keeps its value.
        /// </summary>
        public void ReCalcRecordSlow(int RecordNo)
        {
            for (int i = 0; i < Fields.Count; i++)
            {
                var field = Fields[i];
                if (field.FieldType != "C" || field.Calculation.Length == 0)
                    continue;
                try
                {
                    var result = Formula.Evaluate(field.Calculation, NumberOf);
                    this[i + 1] = result?.ToString("F" + field.Decimals, Invariant) ?? "";
                }
                catch (NotSupportedException)
                {
                }
            }
        }

        /// <summary>Adds the current record (RecordID) to the index file.</summary>
        public void UpdateQWI()
        {
            var index = WritePath("QWI");
            var records = File.Exists(index) ? File.ReadAllLines(index) : Array.Empty<string>();
            if (!records.Contains(RecordID.ToString(Invariant)))
                File.AppendAllText(index, RecordID.ToString(Invariant) + Environment.NewLine);
        }

        public void WriteTransactionFile(string strAction, object QWorigValue = null, string UserName = null)
        {
            var log = LogFile.Length > 0 ? Path.Combine(FilePath, LogFile) : WritePath("QWA");
            var old = QWorigValue is Array values // a 1-based array of the variables' values before the edit
                ? Enumerable.Range(values.GetLowerBound(0), values.Length).Select(i => Convert.ToString(values.GetValue(i)))
                : new[] { Convert.ToString(QWorigValue) };
            var parts = new[] { DateTime.Now.ToString(StampFormat, Invariant), strAction, RecordNo.ToString(Invariant), UserName ?? "" }
                .Concat(old).Append("=>").Concat(Buffer.Values.Skip(1));
            File.AppendAllText(log, string.Join("\t", parts) + Environment.NewLine);
        }

        public void Delete() => throw NotKept();

        public void CopyViewIntoStruc(string ViewName) => throw NotKept();

        public void SaveFiles(string Extension) => throw NotKept();

        private static NotSupportedException NotKept() => new("View data files (V<n>.QWD) are not kept by the QWaccess60 stand-in.");

        internal string ViewTemplate(int no) => Companion(Path.GetFileNameWithoutExtension(_fileName) + (Suffix == "6" ? ".QVM6.V" : ".V") + no);

        private string Suffix => _fileName.EndsWith("6") ? "6" : "";

        private string WritePath(string extension) => Path.Combine(string.IsNullOrEmpty(FilePathOverride) ? FilePath : FilePathOverride, Path.GetFileNameWithoutExtension(_fileName) + "." + extension + Suffix);

        private string DataPath => Path.Combine(FilePath, Path.GetFileNameWithoutExtension(_fileName) + ".QWD" + Suffix);

        private string ReadPath(string extension) => Companion(Path.GetFileName(WritePath(extension)));

        /// <summary>A companion file: in the override folder when there, else beside the schema.</summary>
        private string Companion(string fileName)
        {
            var path = Path.Combine(string.IsNullOrEmpty(FilePathOverride) ? FilePath : FilePathOverride, fileName);
            return File.Exists(path) ? path : Path.Combine(FilePath, fileName);
        }

        private void WriteData()
        {
            File.WriteAllLines(DataPath, _records.Select(Line), Encoding.UTF8);
            _changed = false;
        }

        private Record NewRecord() => new() { Values = Enumerable.Repeat("", Fields.Count + 1).ToArray() };

        private static string Line(Record record) => (record.Deleted ? "*" : "") + string.Join("\t", record.Values.Select(v => (v ?? "").Replace('\t', ' ').Replace('\r', ' ').Replace('\n', ' ')));

        private Record Parse(string line)
        {
            var record = new Record { Deleted = line.StartsWith("*") };
            record.Values = (record.Deleted ? line.Substring(1) : line).Split('\t');
            if (record.Values.Length < Fields.Count + 1)
                record.Values = record.Values.Concat(Enumerable.Repeat("", Fields.Count + 1 - record.Values.Length)).ToArray();
            return record;
        }

        private int Position(object index)
        {
            if (index is string name && !int.TryParse(name, out _))
            {
                int i = Fields.FindIndex(f => f.Name.Equals(name, StringComparison.OrdinalIgnoreCase));
                return i >= 0 ? i + 1 : throw new ArgumentException($"No variable '{name}'.", nameof(index));
            }
            return Convert.ToInt32(index, Invariant);
        }

        private double? NumberOf(int variable) => variable >= 1 && variable < Buffer.Values.Length && TryNumber(Buffer.Values[variable], out var value) ? value : null;

        internal static bool TryNumber(string text, out double value) =>
            double.TryParse(text, NumberStyles.Float, Invariant, out value) || double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, out value);

        private bool Step(int direction)
        {
            for (int no = _position + direction; no >= 1 && no <= _records.Count; no += direction)
                if (!_records[no - 1].Deleted)
                {
                    GetRecord(no);
                    return true;
                }
            // Past the end the call itself still succeeds: no record was read, and the current record is empty.
            _position = direction > 0 ? _records.Count + 1 : 0;
            LastReadOperationGood = false;
            _buffer = NewRecord();
            return true;
        }

        private void LoadRules()
        {
            Rules.Clear();
            var root = Environment.GetEnvironmentVariable("QW_CONFIG_DIR");
            if (string.IsNullOrEmpty(root))
                root = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Lorvilor");
            var shared = Path.Combine(root, "QW6", "QW6SHARED.IQW");
            var rulesFile = File.Exists(shared) ? Ini.Read(shared).Find("SYSTEM")?.Get("RULESFILE") : null;
            var definitions = !string.IsNullOrEmpty(rulesFile) && File.Exists(rulesFile) ? Ini.Read(rulesFile).Where(s => IniSection.Same(s.Name, "RULE")).ToList() : new List<IniSection>();
            foreach (var code in Sections.Find("RULES")?.GetAll("RULE") ?? Enumerable.Empty<string>())
            {
                var rule = definitions.FirstOrDefault(d => IniSection.Same(d.Get("CODE"), code)) ?? new IniSection("RULE");
                Rules.Add(new Rule
                {
                    Name = code,
                    Cond = rule.Get("COND") ?? "",
                    Min = int.TryParse(rule.Get("MIN"), out var min) ? min : 0,
                    Max = int.TryParse(rule.Get("MAX"), out var max) ? max : 0,
                    Zone = rule.Get("ZONE") ?? "",
                    Desc1 = rule.Get("DESC1") ?? "",
                    Desc2 = rule.Get("DESC2") ?? "",
                    Desc3 = rule.Get("DESC3") ?? "",
                });
            }
        }
    }
}
