// Stands in for Syncfusion.XlsIO (ExcelEngine, workbooks, worksheets, ranges): keeps the cells
// in memory and writes them as an .xlsx through DocumentFormat.OpenXml. Only what our code calls.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using X = DocumentFormat.OpenXml.Spreadsheet;

namespace Syncfusion.XlsIO
{
    public enum ExcelVersion { Excel2016 }

    public sealed class ExcelEngine : IDisposable
    {
        public IApplication Excel { get; } = new IApplication();
        public void Dispose() { }
    }

    public sealed class IApplication
    {
        public ExcelVersion DefaultVersion { get; set; } = ExcelVersion.Excel2016;
        public IWorkbooks Workbooks { get; } = new IWorkbooks();
    }

    public sealed class IWorkbooks
    {
        public IWorkbook Create(int sheets)
        {
            var book = new IWorkbook();
            for (var i = 1; i <= sheets; i++) book.Worksheets.Add(new IWorksheet("Sheet" + i));
            return book;
        }
    }

    public sealed class IWorkbook
    {
        public List<IWorksheet> Worksheets { get; } = new List<IWorksheet>();

        public void SaveAs(string path)
        {
            using (var doc = SpreadsheetDocument.Create(path, SpreadsheetDocumentType.Workbook))
            {
                var wbPart = doc.AddWorkbookPart();
                var formats = Worksheets.SelectMany(s => s.Cells.Values).Select(c => c.NumberFormat)
                    .Where(f => f != null).Distinct().ToList();
                var numFmts = new X.NumberingFormats(formats.Select((f, i) => new X.NumberingFormat { NumberFormatId = (uint)(164 + i), FormatCode = f }));
                var cellFormats = new X.CellFormats(new X.CellFormat());
                foreach (var f in formats)
                    cellFormats.Append(new X.CellFormat { NumberFormatId = (uint)(164 + formats.IndexOf(f)), ApplyNumberFormat = true });
                wbPart.AddNewPart<WorkbookStylesPart>().Stylesheet = new X.Stylesheet(numFmts,
                    new X.Fonts(new X.Font()), new X.Fills(new X.Fill(new X.PatternFill { PatternType = X.PatternValues.None }),
                        new X.Fill(new X.PatternFill { PatternType = X.PatternValues.Gray125 })),
                    new X.Borders(new X.Border()), new X.CellStyleFormats(new X.CellFormat()), cellFormats);
                var sheets = new X.Sheets();
                uint id = 1;
                foreach (var sheet in Worksheets)
                {
                    var wsPart = wbPart.AddNewPart<WorksheetPart>();
                    var data = new X.SheetData();
                    foreach (var row in sheet.Cells.GroupBy(c => c.Key.Item1).OrderBy(g => g.Key))
                        data.Append(new X.Row(row.OrderBy(c => c.Key.Item2).Select(c => c.Value.ToCell(c.Key, formats))) { RowIndex = (uint)row.Key });
                    var ws = new X.Worksheet();
                    if (sheet.Widths.Count > 0)
                        ws.Append(new X.Columns(sheet.Widths.OrderBy(w => w.Key).Select(w =>
                            new X.Column { Min = (uint)w.Key, Max = (uint)w.Key, Width = w.Value, CustomWidth = true })));
                    ws.Append(data);
                    wsPart.Worksheet = ws;
                    sheets.Append(new X.Sheet { Id = wbPart.GetIdOfPart(wsPart), SheetId = id++, Name = sheet.Name });
                }
                wbPart.Workbook = new X.Workbook(sheets);
            }
        }
    }

    public sealed class IWorksheet
    {
        internal readonly Dictionary<Tuple<int, int>, IRange> Cells = new Dictionary<Tuple<int, int>, IRange>();
        internal readonly Dictionary<int, double> Widths = new Dictionary<int, double>();

        internal IWorksheet(string name) { Name = name; Range = new IRange(this); }

        public string Name { get; }

        /// <summary>Range[row, column], 1-based.</summary>
        public IRange Range { get; }

        /// <summary>
        /// Gives the whole sheet's indexer, not a range bounded by the filled cells as in XlsIO.
        /// Reading a cell through it adds that cell, so the cell is saved as an empty string.
        /// </summary>
        public IRange UsedRange => Range;
    }

    public sealed class IRange
    {
        private readonly IWorksheet _sheet;
        private object _value;

        internal IRange(IWorksheet sheet) { _sheet = sheet; }

        public IRange this[int row, int column]
        {
            get
            {
                var key = Tuple.Create(row, column);
                if (!_sheet.Cells.TryGetValue(key, out var cell)) _sheet.Cells[key] = cell = new IRange(_sheet);
                return cell;
            }
        }

        /// <summary>
        /// A date's Text uses the current culture's default pattern and ignores NumberFormat,
        /// whereas the library's shown text follows the cell's format.
        /// </summary>
        public string Text { get => _value is DateTime d ? d.ToString(CultureInfo.CurrentCulture) : _value as string; set => _value = value; }

        public DateTime DateTime { get => _value is DateTime d ? d : default; set => _value = value; }

        public string NumberFormat { get; set; }

        /// <summary>Widens each used column to its longest shown value.</summary>
        public void AutofitColumns()
        {
            foreach (var column in _sheet.Cells.GroupBy(c => c.Key.Item2))
                _sheet.Widths[column.Key] = column.Max(c => c.Value._value is DateTime ? c.Value.NumberFormat?.Length ?? 10 : c.Value.Text?.Length ?? 0) + 2;
        }

        internal X.Cell ToCell(Tuple<int, int> key, List<string> formats)
        {
            var cell = new X.Cell { CellReference = ColumnName(key.Item2) + key.Item1 };
            if (NumberFormat != null) cell.StyleIndex = (uint)(1 + formats.IndexOf(NumberFormat));
            if (_value is DateTime d)
                cell.CellValue = new X.CellValue(d.ToOADate().ToString(CultureInfo.InvariantCulture));
            else
            {
                cell.DataType = X.CellValues.InlineString;
                cell.InlineString = new X.InlineString(new X.Text(Text ?? string.Empty) { Space = SpaceProcessingModeValues.Preserve });
            }
            return cell;
        }

        private static string ColumnName(int column)
        {
            var name = string.Empty;
            for (; column > 0; column = (column - 1) / 26) name = (char)('A' + (column - 1) % 26) + name;
            return name;
        }
    }
}
