/*
 * Writes one anonymous row to a temporary xlsx with ExcelExporter.Export, then reopens the
 * workbook read-only through the Open XML SDK. It checks the header row, the text cells and the
 * cell for a null value. It also checks that the DateTime comes back as an OLE Automation date
 * number whose cell style points at a date-time number format.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;
using PELTENOR.Shared.Export;
using Xunit;

namespace PELTENOR.Shared.Tests
{
    public class ExcelExporterTests
    {
        [Fact]
        public void Export_WritesHeadersTextAndDates_ReadBackFromXlsx()
        {
            var path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xlsx");
            var when = new DateTime(2024, 5, 6, 7, 8, 9);
            // Note is cast to string so the anonymous type gets a string property holding null;
            // the test expects its cell C2 to read back as an empty string.
            var rows = new object[] { new { User = "anna", When = when, Note = (string)null } };
            ExcelExporter.Export(path, rows, new[] { new ExportColumnDefinition("User", "user"), new ExportColumnDefinition("When", "When"), new ExportColumnDefinition("Note", "Note") });

            using (var xlsx = SpreadsheetDocument.Open(path, false))
            {
                // Cells are keyed by their reference, such as "B2", so every written cell must
                // carry a CellReference or ToDictionary throws.
                var cells = xlsx.WorkbookPart.WorksheetParts.Single().Worksheet.Descendants<Cell>().ToDictionary(c => c.CellReference.Value);
                Assert.Equal(new[] { "User", "When", "Note", "anna", "" }, new[] { "A1", "B1", "C1", "A2", "C2" }.Select(r => cells[r].InnerText));
                // The date is stored as a number, and parsing it with the invariant culture keeps
                // the machine's decimal separator from changing the value.
                Assert.Equal(when, DateTime.FromOADate(double.Parse(cells["B2"].CellValue.Text, CultureInfo.InvariantCulture)));
                var styles = xlsx.WorkbookPart.WorkbookStylesPart.Stylesheet;
                // StyleIndex is a position in CellFormats; that format's NumberFormatId is then
                // matched against the custom NumberingFormats to read its code.
                var formatId = styles.CellFormats.Elements<CellFormat>().ElementAt((int)cells["B2"].StyleIndex.Value).NumberFormatId.Value;
                Assert.Equal("yyyy-mm-dd hh:mm:ss", styles.NumberingFormats.Elements<NumberingFormat>().Single(f => f.NumberFormatId.Value == formatId).FormatCode.Value);
            }
            File.Delete(path);
        }
    }
}
