// Stands in for QWtool60.dBase (ProgID "QWTool60.dBase") of the old engine's QWtool60 COM library: a dBase table
// (popup .QPD files, the QW5 security users table) read and written in the dBase III format: a 32-byte header, one
// 32-byte descriptor per field, 0x0D, then fixed-length records (flag ' ' or '*' for deleted, then each field padded
// to its length; N fields right-aligned), 0x1A at the end. Text is Latin-1. Deleted records are not read.
using System.Text;

namespace QWtool60
{
    /// <summary>
    /// 018 declares these enums as embedded interop types (TypeIdentifier); compiled here with this local attribute of
    /// the same name, they are ordinary public types that the callers can see.
    /// </summary>
    internal sealed class TypeIdentifierAttribute : Attribute
    {
        public TypeIdentifierAttribute() { }
        public TypeIdentifierAttribute(string scope, string identifier) { }
    }

    public class dBase
    {
        private static readonly Encoding Latin1 = Encoding.GetEncoding(28591);
        private readonly List<string[]> _records = new();
        private string[] _buffer;
        private string _fileName;
        private bool _changed;

        public OpenModes OpenMode { get; set; }

        public Fields Fields { get; } = new();

        public int RecordCount => _records.Count;

        /// <summary>Field values of the record being built (1-based), written by PutRecord.</summary>
        public object this[int field]
        {
            get => _buffer[field - 1];
            set => _buffer[field - 1] = Convert.ToString(value);
        }

        /// <summary>Reads the table; in FileCreate mode names the file that CloseFile writes the records put so far to.</summary>
        public void OpenFile(string fileName)
        {
            _fileName = fileName;
            if (OpenMode == OpenModes.FileCreate)
            {
                _changed = true;
                return;
            }

            var bytes = File.ReadAllBytes(fileName);
            int count = BitConverter.ToInt32(bytes, 4), headerLength = BitConverter.ToInt16(bytes, 8), recordLength = BitConverter.ToInt16(bytes, 10);
            Fields.Clear();
            _records.Clear();
            for (int p = 32; bytes[p] != 0x0D; p += 32)
                Fields.Add(Latin1.GetString(bytes, p, 11).TrimEnd('\0'), ((char)bytes[p + 11]).ToString(), bytes[p + 16], bytes[p + 17]);
            for (int r = 0; r < count; r++)
            {
                int p = headerLength + r * recordLength;
                if (bytes[p] == '*')
                    continue;
                var record = new string[Fields.Count];
                p++;
                for (int f = 0; f < Fields.Count; p += Fields[f].Length, f++)
                    record[f] = Latin1.GetString(bytes, p, Fields[f].Length).Trim();
                _records.Add(record);
            }
        }

        public void CloseFile()
        {
            if (_changed && _fileName != null && OpenMode != OpenModes.FileReadOnly)
                Write(_fileName);
            _changed = false;
            _fileName = null;
        }

        /// <summary>All values as a 1-based [field, record] array.</summary>
        public object GetTableValues()
        {
            var values = Array.CreateInstance(typeof(object), new[] { Fields.Count, _records.Count }, new[] { 1, 1 });
            for (int r = 0; r < _records.Count; r++)
                for (int f = 0; f < Fields.Count; f++)
                    values.SetValue(_records[r][f], f + 1, r + 1);
            return values;
        }

        /// <summary>A copy of a [field, record] array with its records ordered by one field.</summary>
        public object SortTableValues(object tableValues, int field, SortOrders order)
        {
            var values = (Array)tableValues;
            int firstField = values.GetLowerBound(0), lastField = values.GetUpperBound(0), firstRecord = values.GetLowerBound(1);
            var records = Enumerable.Range(firstRecord, values.GetLength(1));
            Func<int, string> key = r => Convert.ToString(values.GetValue(field, r));
            var sorted = (order == SortOrders.SortDescending ? records.OrderByDescending(key, StringComparer.Ordinal) : records.OrderBy(key, StringComparer.Ordinal)).ToList();
            var result = Array.CreateInstance(typeof(object), new[] { values.GetLength(0), sorted.Count }, new[] { firstField, firstRecord });
            for (int r = 0; r < sorted.Count; r++)
                for (int f = firstField; f <= lastField; f++)
                    result.SetValue(values.GetValue(f, sorted[r]), f, firstRecord + r);
            return result;
        }

        /// <summary>A key as stored (padded to the key field's length) back to its characters, at most length of them.</summary>
        public string DecodeKey(object key, int length)
        {
            var text = Convert.ToString(key).TrimEnd();
            return text.Length > length ? text.Substring(0, length) : text;
        }

        /// <summary>A key padded (or cut) to the key field's length.</summary>
        public string EncodeKey(object key, int length) => Convert.ToString(key).PadRight(length).Substring(0, length);

        public void InitRecord() => _buffer = new string[Fields.Count];

        /// <summary>Writes the record built: 0 (or a number past the end) appends, a record number replaces that record.</summary>
        public void PutRecord(int recordNo)
        {
            if (OpenMode == OpenModes.FileReadOnly)
                throw new InvalidOperationException("The table is open read-only.");
            if (recordNo < 1 || recordNo > _records.Count)
                _records.Add((string[])_buffer.Clone());
            else
                _records[recordNo - 1] = (string[])_buffer.Clone();
            _changed = true;
        }

        private void Write(string fileName)
        {
            int recordLength = 1 + Fields.Sum(f => f.Length), headerLength = 32 + 32 * Fields.Count + 1;
            var today = DateTime.Today;
            using var writer = new BinaryWriter(File.Create(fileName));
            writer.Write(new byte[] { 3, (byte)(today.Year - 1900), (byte)today.Month, (byte)today.Day });
            writer.Write(_records.Count);
            writer.Write((short)headerLength);
            writer.Write((short)recordLength);
            writer.Write(new byte[20]);
            foreach (var field in Fields)
            {
                writer.Write(Fixed(field.Name, 11, '\0', false));
                writer.Write((byte)field.Type[0]);
                writer.Write(new byte[4]);
                writer.Write(new[] { (byte)field.Length, (byte)field.Decimals });
                writer.Write(new byte[14]);
            }
            writer.Write((byte)0x0D);
            foreach (var record in _records)
            {
                writer.Write((byte)' ');
                for (int f = 0; f < Fields.Count; f++)
                    writer.Write(Fixed(record[f], Fields[f].Length, ' ', Fields[f].Type == "N"));
            }
            writer.Write((byte)0x1A);
        }

        private static byte[] Fixed(string text, int length, char pad, bool right)
        {
            text ??= "";
            if (text.Length > length)
                text = text.Substring(0, length);
            return Latin1.GetBytes(right ? text.PadLeft(length, pad) : text.PadRight(length, pad));
        }
    }

    /// <summary>A table's (or a view recordset's) fields.</summary>
    public class Fields : List<Field>
    {
        public Field Add(string Name, string Type, int Length, int Decimals, int Flags = 0)
        {
            var field = new Field { Name = Name, Type = Type, Length = Length, Decimals = Decimals };
            Add(field);
            return field;
        }
    }

    public class Field
    {
        public string Name { get; set; }
        public string Type { get; set; }
        public int Length { get; set; }
        public int Decimals { get; set; }
    }
}
