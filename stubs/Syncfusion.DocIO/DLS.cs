// Stands in for Syncfusion.DocIO / Syncfusion.DocIO.DLS: the Word document model that our code
// builds and walks (sections, bodies, paragraphs, text ranges, fields, tables, pictures), with
// mail merge and IF-field evaluation. The .docx mapping is in Docx.cs. Only what our code calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace Syncfusion.DocIO
{
    public enum FormatType { Docx, Docm, Dotx, Dotm }
}

namespace Syncfusion.DocIO.DLS
{
    public enum PageOrientation { Portrait, Landscape }
    public enum HorizontalAlignment { Left, Center, Right, Justify }
    public enum ShapeHorizontalAlignment { None, Left, Center, Right }
    public enum UnderlineStyle { None, Single }
    public enum BorderStyle { None, Single }
    public enum HeaderFooterType { OddHeader, OddFooter }
    public enum FieldType { FieldUnknown, FieldIf, FieldMergeField }
    public enum FieldMarkType { FieldSeparator, FieldEnd }
    public enum EntityType { Field }

    public interface IEntity
    {
        Entity Owner { get; }
        IEntity NextSibling { get; }
    }

    public abstract class Entity : IEntity
    {
        internal EntityCollection Parent;
        public WordDocument Document { get; internal set; }
        public Entity Owner => Parent?.Owner;

        public IEntity NextSibling
        {
            get
            {
                var i = Parent?.IndexOf(this) ?? -1;
                return i >= 0 && i + 1 < Parent.Count ? Parent[i + 1] : null;
            }
        }

        internal virtual IEnumerable<Entity> Children => Enumerable.Empty<Entity>();
        internal IEnumerable<Entity> Walk() => new[] { this }.Concat(Children.ToList().SelectMany(c => c.Walk()));
    }

    public class EntityCollection : IEnumerable<Entity>
    {
        private readonly List<Entity> _items = new List<Entity>();
        internal EntityCollection(Entity owner) { Owner = owner; }
        internal Entity Owner { get; }
        public int Count => _items.Count;
        public Entity this[int index] => _items[index];
        public int IndexOf(IEntity entity) => _items.IndexOf(entity as Entity);
        public int Add(IEntity entity) { Insert(Count, entity); return Count - 1; }

        /// <summary>A field taken from another paragraph brings its whole range (start to end mark) along.</summary>
        public void Insert(int index, IEntity entity)
        {
            var moved = entity is WField field && field.Parent != null ? field.Range() : new List<Entity> { (Entity)entity };
            foreach (var e in moved)
            {
                e.Parent?.Remove(e);
                e.Parent = this;
                _items.Insert(index++, e);
            }
        }

        public void Remove(IEntity entity) { if (_items.Remove(entity as Entity)) ((Entity)entity).Parent = null; }
        public IEnumerator<Entity> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class EntityCollection<T> : EntityCollection where T : Entity
    {
        internal EntityCollection(Entity owner) : base(owner) { }
        public new T this[int index] => (T)base[index];
    }

    public class DocVariables
    {
        internal readonly Dictionary<string, string> Items = new Dictionary<string, string>();
        public string this[string name] { get => Items.TryGetValue(name, out var v) ? v : null; set => Items[name] = value; }
    }

    public partial class WordDocument : IDisposable
    {
        public WordDocument() { MailMerge = new MailMerge(this); }

        /// <summary>
        /// The format type is ignored in this stub, and the file goes through Load whatever type is
        /// passed, unlike Syncfusion, which opens the file as the given format.
        /// </summary>
        public WordDocument(string path, FormatType type) : this() { Load(path); }

        public EntityCollection<WSection> Sections { get; } = new EntityCollection<WSection>(null);
        public DocVariables Variables { get; } = new DocVariables();
        public MailMerge MailMerge { get; }

        public IWSection AddSection()
        {
            var section = new WSection(this);
            Sections.Add(section);
            return section;
        }

        internal IEnumerable<Entity> AllEntities() => Sections.ToList().SelectMany(s => s.Walk());

        /// <summary>Evaluates every IF field and puts its result between its separator and end mark.</summary>
        public void UpdateDocumentFields()
        {
            // Only IF fields are evaluated here, unlike Syncfusion's UpdateDocumentFields, which
            // also updates other field kinds.
            foreach (var field in AllEntities().OfType<WIfField>().ToList())
                field.Update();
        }

        /// <summary>
        /// All three arguments are ignored in this stub and every field in the document is
        /// returned, unlike Syncfusion, which returns only the items of the given entity type whose
        /// named property has the given value.
        /// </summary>
        public List<Entity> FindAllItemsByProperty(EntityType type, string propertyName, string propertyValue) =>
            AllEntities().Where(e => e is WField).ToList();

        private IEnumerable<WTextRange> Texts(string text, bool caseSensitive) =>
            AllEntities().Where(e => e.GetType() == typeof(WTextRange)).Cast<WTextRange>()
                .Where(t => t.Text != null && t.Text.IndexOf(text, caseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase) >= 0);

        /// <summary>
        /// This stub ignores wholeWord and finds a match only inside one plain text range, unlike
        /// Syncfusion, which honours whole-word matching and also finds text spanning several
        /// ranges (which GetAsOneRange then joins).
        /// </summary>
        public TextSelection Find(string given, bool caseSensitive, bool wholeWord)
        {
            var range = Texts(given, caseSensitive).FirstOrDefault();
            return range == null ? null : new TextSelection(range);
        }

        /// <summary>
        /// This stub ignores wholeWord. It returns the number of text ranges changed rather than
        /// the number of replacements made, as Syncfusion does: a range holding the word twice
        /// counts once here.
        /// </summary>
        public int Replace(string given, string replace, bool caseSensitive, bool wholeWord)
        {
            var ranges = Texts(given, caseSensitive).ToList();
            foreach (var t in ranges)
                t.Text = caseSensitive ? t.Text.Replace(given, replace)
                    : System.Text.RegularExpressions.Regex.Replace(t.Text, System.Text.RegularExpressions.Regex.Escape(given), replace.Replace("$", "$$"), System.Text.RegularExpressions.RegexOptions.IgnoreCase);
            return ranges.Count;
        }

        /// <summary>
        /// Close and Dispose do nothing in this stub, whereas Syncfusion's release the document's
        /// resources.
        /// </summary>
        public void Close() { }
        public void Dispose() { }
    }

    public class TextSelection
    {
        private readonly WTextRange _range;
        internal TextSelection(WTextRange range) { _range = range; }
        public WTextRange GetAsOneRange() => _range;
    }

    public class WPageSetup
    {
        internal float PageWidth = 612, PageHeight = 792, LeftMargin = 72, RightMargin = 72, TopMargin = 72, BottomMargin = 72;

        public PageOrientation Orientation
        {
            get => PageWidth > PageHeight ? PageOrientation.Landscape : PageOrientation.Portrait;
            set { if (value != Orientation) (PageWidth, PageHeight) = (PageHeight, PageWidth); }
        }

        public float ClientWidth => PageWidth - LeftMargin - RightMargin;
    }

    public interface IWSection
    {
        WPageSetup PageSetup { get; }
        WHeadersFooters HeadersFooters { get; }
        WTextBody Body { get; }
        IWParagraph AddParagraph();
        IWTable AddTable();
    }

    public class WSection : Entity, IWSection
    {
        internal WSection(WordDocument doc)
        {
            Document = doc;
            Body = new WTextBody(doc);
            HeadersFooters = new WHeadersFooters(doc);
        }

        public WPageSetup PageSetup { get; } = new WPageSetup();
        public WHeadersFooters HeadersFooters { get; }
        public WTextBody Body { get; }
        public IWParagraph AddParagraph() => Body.AddParagraph();
        public IWTable AddTable() => Body.AddTable();
        internal override IEnumerable<Entity> Children => new Entity[] { HeadersFooters.Header, Body, HeadersFooters.Footer };
    }

    public class WHeadersFooters
    {
        internal WHeadersFooters(WordDocument doc) { Header = new HeaderFooter(doc); Footer = new HeaderFooter(doc); }
        public HeaderFooter Header { get; }
        public HeaderFooter Footer { get; }
        public HeaderFooter this[HeaderFooterType type] => type == HeaderFooterType.OddHeader ? Header : Footer;
    }

    public class WTextBody : Entity
    {
        public WTextBody(WordDocument doc) { Document = doc; ChildEntities = new EntityCollection(this); }
        public EntityCollection ChildEntities { get; }
        internal override IEnumerable<Entity> Children => ChildEntities;

        public IWParagraph AddParagraph()
        {
            var paragraph = new WParagraph(Document);
            ChildEntities.Add(paragraph);
            return paragraph;
        }

        public IWTable AddTable()
        {
            var table = new WTable(Document);
            ChildEntities.Add(table);
            return table;
        }
    }

    public class HeaderFooter : WTextBody
    {
        public HeaderFooter(WordDocument doc) : base(doc) { }
    }

    public class WParagraphFormat
    {
        public HorizontalAlignment HorizontalAlignment { get; set; }
    }

    public interface IWParagraph : IEntity
    {
        WordDocument Document { get; }
        EntityCollection Items { get; }
        EntityCollection ChildEntities { get; }
        WParagraphFormat ParagraphFormat { get; }
        IWTextRange AppendText(string text);
        IWField AppendField(string fieldName, FieldType fieldType);
        IWPicture AppendPicture(Image image);
    }

    public class WParagraph : Entity, IWParagraph
    {
        public WParagraph(WordDocument doc) { Document = doc; ChildEntities = new EntityCollection(this); }
        public EntityCollection ChildEntities { get; }
        public EntityCollection Items => ChildEntities;
        public WParagraphFormat ParagraphFormat { get; } = new WParagraphFormat();
        internal override IEnumerable<Entity> Children => ChildEntities;

        /// <summary>The text shown: text ranges outside field codes.</summary>
        public string Text
        {
            get
            {
                var text = new StringBuilder();
                var inCode = new Stack<bool>();
                foreach (var e in ChildEntities)
                {
                    if (e is WField) inCode.Push(true);
                    else if (e is WFieldMark mark && inCode.Count > 0)
                    {
                        inCode.Pop();
                        if (mark.Type == FieldMarkType.FieldSeparator) inCode.Push(false);
                    }
                    else if (e is WTextRange range && !inCode.Contains(true)) text.Append(range.Text);
                }
                return text.ToString();
            }
        }

        public IWTextRange AppendText(string text)
        {
            var range = new WTextRange(Document) { Text = text };
            ChildEntities.Add(range);
            return range;
        }

        /// <summary>Appends field start, field code, separator, result and end mark.</summary>
        public IWField AppendField(string fieldName, FieldType fieldType)
        {
            WField field;
            string code, result;
            if (fieldType == FieldType.FieldMergeField)
            {
                field = new WMergeField(Document);
                code = " MERGEFIELD \"" + fieldName.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\" ";
                result = "\u00AB" + fieldName + "\u00BB";
            }
            else
            {
                field = fieldType == FieldType.FieldIf ? new WIfField(Document) : new WField(Document);
                code = fieldType == FieldType.FieldIf ? "IF " + fieldName : fieldName;
                result = null;
            }
            ChildEntities.Add(field);
            ChildEntities.Add(new WTextRange(Document) { Text = code });
            ChildEntities.Add(new WFieldMark(Document, FieldMarkType.FieldSeparator));
            if (result != null) ChildEntities.Add(new WTextRange(Document) { Text = result });
            ChildEntities.Add(new WFieldMark(Document, FieldMarkType.FieldEnd));
            return field;
        }

        public IWPicture AppendPicture(Image image)
        {
            var picture = new WPicture(Document);
            using (var stream = new MemoryStream())
            {
                image.Save(stream, ImageFormat.Png);
                picture.ImageBytes = stream.ToArray();
            }
            picture.Width = image.Width * 72f / (image.HorizontalResolution > 0 ? image.HorizontalResolution : 96);
            picture.Height = image.Height * 72f / (image.VerticalResolution > 0 ? image.VerticalResolution : 96);
            ChildEntities.Add(picture);
            return picture;
        }
    }

    public class WCharacterFormat
    {
        public Color TextBackgroundColor { get; set; } = Color.Empty;
        public Color TextColor { get; set; } = Color.Empty;
        public string FontName { get; set; } = "Times New Roman";
        public float FontSize { get; set; } = 10;
        public bool Bold { get; set; }
        public bool Italic { get; set; }
        public UnderlineStyle UnderlineStyle { get; set; }
        internal WCharacterFormat Clone() => (WCharacterFormat)MemberwiseClone();
    }

    public interface IWTextRange : IEntity
    {
        string Text { get; set; }
        WCharacterFormat CharacterFormat { get; }
        WParagraph OwnerParagraph { get; }
    }

    public class WTextRange : Entity, IWTextRange
    {
        public WTextRange(WordDocument doc) { Document = doc; }
        public string Text { get; set; }
        public WCharacterFormat CharacterFormat { get; internal set; } = new WCharacterFormat();
        public WParagraph OwnerParagraph => Owner as WParagraph;
    }

    public class WFieldMark : Entity
    {
        public WFieldMark(WordDocument doc, FieldMarkType type) { Document = doc; Type = type; }
        public FieldMarkType Type { get; }
    }

    public interface IWField : IWTextRange
    {
        FieldType FieldType { get; }
        string FieldCode { get; set; }
    }

    /// <summary>A field's start. Its code, separator, result and end mark follow it in the same paragraph.</summary>
    public class WField : WTextRange, IWField
    {
        public WField(WordDocument doc) : base(doc) { }
        public virtual FieldType FieldType => FieldType.FieldUnknown;

        /// <summary>This field's items up to its end mark; separator is the index of its separator (-1: none).</summary>
        internal List<Entity> Range() => Range(out _);

        internal List<Entity> Range(out int separator)
        {
            var list = new List<Entity>();
            var depth = 0;
            separator = -1;
            for (var i = Parent.IndexOf(this); i < Parent.Count; i++)
            {
                var e = Parent[i];
                list.Add(e);
                if (e is WField) depth++;
                else if (e is WFieldMark mark && mark.Type == FieldMarkType.FieldSeparator && depth == 1 && separator < 0) separator = list.Count - 1;
                else if (e is WFieldMark end && end.Type == FieldMarkType.FieldEnd && --depth == 0) break;
            }
            return list;
        }

        /// <summary>The code's own text ranges (not those of nested fields).</summary>
        internal List<WTextRange> CodeRanges()
        {
            var range = Range(out var separator);
            var stop = separator < 0 ? range.Count - 1 : separator;
            var result = new List<WTextRange>();
            var depth = 0;
            for (var i = 1; i < stop; i++)
            {
                if (range[i] is WField) depth++;
                else if (range[i] is WFieldMark mark && mark.Type == FieldMarkType.FieldEnd) depth--;
                else if (depth == 0 && range[i] is WTextRange text) result.Add(text);
            }
            return result;
        }

        public string FieldCode
        {
            get => string.Concat(CodeRanges().Select(r => r.Text));
            set
            {
                var next = NextSibling;
                if (next is WTextRange text && !(next is WField)) text.Text = value;
                else Parent.Insert(Parent.IndexOf(this) + 1, new WTextRange(Document) { Text = value });
            }
        }

        /// <summary>Puts one text range as the field's result.</summary>
        internal void SetResult(WTextRange result)
        {
            var range = Range(out var separator);
            if (separator < 0)
            {
                Parent.Insert(Parent.IndexOf(range.Last()), new WFieldMark(Document, FieldMarkType.FieldSeparator));
                range = Range(out separator);
            }
            foreach (var e in range.Skip(separator + 1).Take(range.Count - separator - 2)) Parent.Remove(e);
            Parent.Insert(Parent.IndexOf(range.Last()), result);
        }

        /// <summary>Replaces the field by its result.</summary>
        public void Unlink()
        {
            var range = Range(out var separator);
            var owner = Parent;
            var remove = separator < 0 ? range : range.Take(separator + 1).Concat(range.Skip(range.Count - 1));
            foreach (var e in remove.ToList()) owner.Remove(e);
        }
    }

    public interface IWMergeField : IWField
    {
        string FieldName { get; }
    }

    public class WMergeField : WField, IWMergeField
    {
        public WMergeField(WordDocument doc) : base(doc) { }
        public override FieldType FieldType => FieldType.FieldMergeField;

        /// <summary>The name after MERGEFIELD, quoted (with \" and \\ escapes) or up to the first space.</summary>
        public string FieldName
        {
            get
            {
                var code = FieldCode.Trim();
                code = code.Substring(Math.Min(code.Length, "MERGEFIELD".Length)).TrimStart();
                if (!code.StartsWith("\"")) return code.Split(' ')[0];
                var name = new StringBuilder();
                for (var i = 1; i < code.Length && code[i] != '"'; i++)
                    name.Append(code[i] == '\\' && i + 1 < code.Length ? code[++i] : code[i]);
                return name.ToString();
            }
        }
    }

    public class WIfField : WField
    {
        public WIfField(WordDocument doc) : base(doc) { }
        public override FieldType FieldType => FieldType.FieldIf;

        /// <summary>IF left operator right "true text" "false text": the chosen text keeps its run's format.</summary>
        internal void Update()
        {
            var ranges = CodeRanges();
            var tokens = new List<Tuple<string, WTextRange>>();
            foreach (var range in ranges)
            {
                var text = range.Text ?? string.Empty;
                for (var i = 0; i < text.Length; i++)
                {
                    if (char.IsWhiteSpace(text[i])) continue;
                    var token = new StringBuilder();
                    var quoted = text[i] == '"';
                    if (quoted) i++;
                    for (; i < text.Length && (quoted ? text[i] != '"' : !char.IsWhiteSpace(text[i])); i++) token.Append(text[i]);
                    tokens.Add(Tuple.Create(token.ToString(), range));
                }
            }
            if (tokens.Count > 0 && tokens[0].Item1.Equals("IF", StringComparison.OrdinalIgnoreCase)) tokens.RemoveAt(0);
            while (tokens.Count < 5) tokens.Add(Tuple.Create(string.Empty, (WTextRange)this));
            var chosen = Compare(tokens[0].Item1, tokens[1].Item1, tokens[2].Item1) ? tokens[3] : tokens[4];
            SetResult(new WTextRange(Document) { Text = chosen.Item1, CharacterFormat = chosen.Item2.CharacterFormat.Clone() });
        }

        private static bool Compare(string left, string op, string right)
        {
            var numeric = double.TryParse(left, NumberStyles.Float, CultureInfo.CurrentCulture, out var l)
                          & double.TryParse(right, NumberStyles.Float, CultureInfo.CurrentCulture, out var r);
            var c = numeric ? l.CompareTo(r) : string.CompareOrdinal(left, right);
            switch (op)
            {
                case "=": return c == 0;
                case "<>": return c != 0;
                case "<": return c < 0;
                case ">": return c > 0;
                case "<=": return c <= 0;
                case ">=": return c >= 0;
                default: return false;
            }
        }
    }

    public interface IWPicture : IEntity
    {
        float Width { get; set; }
        float Height { get; set; }
        ShapeHorizontalAlignment HorizontalAlignment { get; set; }
    }

    public class WPicture : Entity, IWPicture
    {
        public WPicture(WordDocument doc) { Document = doc; }
        internal byte[] ImageBytes;
        public float Width { get; set; }
        public float Height { get; set; }
        public ShapeHorizontalAlignment HorizontalAlignment { get; set; }
    }

    public class Borders
    {
        public BorderStyle BorderType { get; set; } = BorderStyle.Single;
    }

    public class RowFormat
    {
        public Borders Borders { get; } = new Borders();
        public bool IsAutoResized { get; set; }
    }

    public interface IWTable : IEntity
    {
        WordDocument Document { get; }
        EntityCollection<WTableRow> Rows { get; }
        RowFormat TableFormat { get; }
        void ResetCells(int rows, int columns);
    }

    public class WTable : Entity, IWTable
    {
        public WTable(WordDocument doc) { Document = doc; Rows = new EntityCollection<WTableRow>(this); }
        public EntityCollection<WTableRow> Rows { get; }
        public RowFormat TableFormat { get; } = new RowFormat();
        internal override IEnumerable<Entity> Children => Rows;

        /// <summary>Makes rows x columns empty cells sharing the last section's client width.</summary>
        public void ResetCells(int rows, int columns)
        {
            foreach (var row in Rows.ToList()) Rows.Remove(row);
            var width = (Document.Sections.Count > 0 ? Document.Sections[Document.Sections.Count - 1].PageSetup.ClientWidth : 468) / Math.Max(columns, 1);
            for (var r = 0; r < rows; r++)
            {
                var row = new WTableRow(Document);
                for (var c = 0; c < columns; c++) row.Cells.Add(new WTableCell(Document) { Width = width });
                Rows.Add(row);
            }
        }
    }

    public class WTableRow : Entity
    {
        public WTableRow(WordDocument doc) { Document = doc; Cells = new EntityCollection<WTableCell>(this); }
        public EntityCollection<WTableCell> Cells { get; }
        internal override IEnumerable<Entity> Children => Cells;
    }

    public class Paddings
    {
        public float Left { get; set; } = 5.4f;
        public float Right { get; set; } = 5.4f;
    }

    public class CellFormat
    {
        public Color BackColor { get; set; } = Color.Empty;
        public Paddings Paddings { get; } = new Paddings();
    }

    public class WTableCell : WTextBody
    {
        public WTableCell(WordDocument doc) : base(doc) { }
        public float Width { get; set; }
        public CellFormat CellFormat { get; } = new CellFormat();
    }

    public class MergeFieldEventArgs : EventArgs
    {
        public string FieldName { get; internal set; }
        public object FieldValue { get; internal set; }
        public string Text { get; set; }
        public WTextRange TextRange { get; internal set; }
        public IWMergeField CurrentMergeField { get; internal set; }
    }

    public class MailMerge
    {
        private readonly WordDocument _document;
        internal MailMerge(WordDocument document) { _document = document; }

        public event EventHandler<MergeFieldEventArgs> MergeField;

        public string[] GetMergeFieldNames() =>
            _document.AllEntities().OfType<WMergeField>().Select(f => f.FieldName).Distinct().ToArray();

        /// <summary>Each merge field becomes a text range holding its value; a field with no value is removed.</summary>
        public void Execute(string[] fieldNames, string[] fieldValues)
        {
            foreach (var field in _document.AllEntities().OfType<WMergeField>().ToList())
            {
                var range = field.Range();
                var index = Array.FindIndex(fieldNames, n => string.Equals(n, field.FieldName, StringComparison.OrdinalIgnoreCase));
                if (index >= 0)
                {
                    var args = new MergeFieldEventArgs
                    {
                        FieldName = field.FieldName,
                        FieldValue = fieldValues[index],
                        Text = fieldValues[index],
                        TextRange = new WTextRange(_document) { CharacterFormat = field.CharacterFormat.Clone() },
                        CurrentMergeField = field
                    };
                    MergeField?.Invoke(this, args);
                    args.TextRange.Text = args.Text;
                    field.Parent.Insert(field.Parent.IndexOf(field), args.TextRange);
                }
                var owner = field.Parent;
                foreach (var e in range) owner.Remove(e);
            }
        }
    }
}
