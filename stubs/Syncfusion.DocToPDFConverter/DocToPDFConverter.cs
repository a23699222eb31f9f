// Stands in for Syncfusion.DocToPDFConverter and the Syncfusion.Pdf document it returns. Not a
// layout engine: the PDF holds the document's text, paragraph by paragraph (headers, body with
// table cells, footers), wrapped to the page's client width in one plain font (Helvetica).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Syncfusion.DocIO.DLS;
using Syncfusion.Pdf;

namespace Syncfusion.DocToPDFConverter
{
    public class DocToPDFConverter : IDisposable
    {
        public PdfDocument ConvertToPDF(WordDocument document)
        {
            var lines = new List<string>();
            var first = document.Sections.Count > 0 ? document.Sections[0].PageSetup : new WPageSetup();
            var perLine = (int)(first.ClientWidth / (PdfDocument.FontSize * 0.5f));
            // Each section's Header and Footer text is written once, before and after its body,
            // rather than repeated on every page as the real converter does.
            foreach (WSection section in document.Sections)
                foreach (var body in new WTextBody[] { section.HeadersFooters.Header, section.Body, section.HeadersFooters.Footer })
                    foreach (var paragraph in Paragraphs(body))
                        foreach (var line in paragraph.Text.Replace("\r", string.Empty).Replace('\t', ' ').Split('\n', '\v'))
                            lines.AddRange(Wrap(line, perLine));
            return new PdfDocument(lines, first.Orientation == PageOrientation.Landscape);
        }

        private static IEnumerable<WParagraph> Paragraphs(WTextBody body) =>
            body.ChildEntities.SelectMany(e => e is WParagraph p ? new[] { p }
                : e is WTable t ? t.Rows.Cast<WTableRow>().SelectMany(r => r.Cells.Cast<WTableCell>()).SelectMany(Paragraphs)
                : Enumerable.Empty<WParagraph>());

        private static IEnumerable<string> Wrap(string line, int width)
        {
            while (line.Length > width)
            {
                var cut = line.LastIndexOf(' ', width);
                if (cut <= 0) cut = width;
                yield return line.Substring(0, cut);
                line = line.Substring(cut).TrimStart();
            }
            yield return line;
        }

        public void Dispose() { }
    }
}

namespace Syncfusion.Pdf
{
    public class PdfDocument : IDisposable
    {
        internal const float FontSize = 11, Leading = 14, Margin = 72;
        private readonly List<string> _lines;
        private readonly float _width, _height;

        /// <summary>
        /// Pages are always 612 by 792 points, swapped for landscape, whatever paper size the Word
        /// sections set. Every page also takes the first section's orientation. The real converter
        /// lays out each section on its own page setup.
        /// </summary>
        internal PdfDocument(List<string> lines, bool landscape)
        {
            _lines = lines;
            (_width, _height) = landscape ? (792f, 612f) : (612f, 792f);
        }

        /// <summary>Writes catalog, page tree, font, then a page and its content stream per page, and the xref table.</summary>
        public void Save(string path)
        {
            var latin1 = Encoding.GetEncoding("iso-8859-1");
            var perPage = Math.Max(1, (int)((_height - 2 * Margin) / Leading));
            var pages = Enumerable.Range(0, Math.Max(1, (_lines.Count + perPage - 1) / perPage))
                .Select(p => _lines.Skip(p * perPage).Take(perPage).ToList()).ToList();
            var objects = new List<string>
            {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [" + string.Join(" ", pages.Select((p, i) => (4 + 2 * i) + " 0 R")) + "] /Count " + pages.Count + " >>",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>"
            };
            for (var i = 0; i < pages.Count; i++)
            {
                var content = new StringBuilder($"BT /F1 {FontSize} Tf {Leading} TL {Margin} {_height - Margin - FontSize} Td\n");
                foreach (var line in pages[i])
                    content.Append('(').Append(Escape(line)).Append(") Tj T*\n");
                content.Append("ET");
                objects.Add($"<< /Type /Page /Parent 2 0 R /MediaBox [0 0 {_width} {_height}] /Resources << /Font << /F1 3 0 R >> >> /Contents {5 + 2 * i} 0 R >>");
                objects.Add($"<< /Length {latin1.GetByteCount(content.ToString())} >>\nstream\n{content}\nendstream");
            }
            using (var stream = new MemoryStream())
            {
                var offsets = new List<long>();
                void Write(string text) { var bytes = latin1.GetBytes(text); stream.Write(bytes, 0, bytes.Length); }
                Write("%PDF-1.4\n");
                for (var i = 0; i < objects.Count; i++)
                {
                    offsets.Add(stream.Position);
                    Write($"{i + 1} 0 obj\n{objects[i]}\nendobj\n");
                }
                var xref = stream.Position;
                Write($"xref\n0 {objects.Count + 1}\n0000000000 65535 f \n" + string.Concat(offsets.Select(o => $"{o:D10} 00000 n \n")));
                Write($"trailer\n<< /Size {objects.Count + 1} /Root 1 0 R >>\nstartxref\n{xref}\n%%EOF\n");
                File.WriteAllBytes(path, stream.ToArray());
            }
        }

        private static string Escape(string text) =>
            new string(text.Select(c => c > 255 ? '?' : c).ToArray()).Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)");

        public void Dispose() { }
    }
}
