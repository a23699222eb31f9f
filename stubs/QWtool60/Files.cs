// Stands in for QWtool60.Files, View and the index file of the old engine's QWtool60 COM library.
// An application's index file (.QWI) is the stand-in's own plain text: one data-file record number a line
// (QWaccess60.Connection.UpdateQWI adds them). A View is a view template's output fields (Connection.GetView).
namespace QWtool60
{
    public static class Files
    {
        /// <summary>Opens the file of an application (a QWaccess60.Connection) with the given extension, e.g. "QWI".</summary>
        public static IndexFile OpenFile(object connection, string extension)
        {
            dynamic application = connection;
            string fileName = application.FileName, folder = application.FilePathOverride;
            if (string.IsNullOrEmpty(folder))
                folder = Path.GetDirectoryName(fileName);
            return new IndexFile(Path.Combine(folder, Path.GetFileNameWithoutExtension(fileName) + "." + extension));
        }
    }

    public class IndexFile
    {
        private readonly string _fileName;
        private List<int> _records = new();
        private int _position;

        public IndexFile(string fileName) => _fileName = fileName;

        public int RecordCount => _records.Count;

        public void LoadIndex()
        {
            _records = File.Exists(_fileName)
                ? File.ReadAllLines(_fileName).Where(l => l.Trim().Length > 0).Select(l => int.Parse(l.Trim())).ToList()
                : new List<int>();
            _position = 0;
        }

        public void FirstRecord() => _position = 0;

        public void NextRecord() => _position++;

        /// <summary>The current entry's "Record#" (its data-file record number).</summary>
        public object Field(string name)
        {
            if (!name.Equals("Record#", StringComparison.OrdinalIgnoreCase))
                throw new ArgumentException($"The index has no field '{name}'.", nameof(name));
            return _records[_position];
        }

        public void Close() => _records = new List<int>();
    }

    /// <summary>A view template's output: one recordset whose fields are the view's columns.</summary>
    public class View
    {
        public List<Recordset> Recordsets { get; } = new();

        public Field GetOutputField(string name) => Recordsets.SelectMany(r => r.Fields).FirstOrDefault(f => string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase));
    }

    public class Recordset
    {
        public Fields Fields { get; } = new();
    }
}
