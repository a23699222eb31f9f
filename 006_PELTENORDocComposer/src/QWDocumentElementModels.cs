/*
 * Plain classes for a composed document as kept in its JSON. They cover the text, image and table
 * elements (all IQWDocumentElement), the rows, cells, settings and column widths of tables, fonts
 * that convert to and from System.Drawing.Font, and QWApplicationData, which holds the values a
 * document is filled with. Initializers give a new element a font, colors and empty lists instead
 * of nulls.
 */
using System.Collections.Generic;
using System.Drawing;

namespace PELTENOR.DocComposer
{
    /// <summary>
    /// A font as stored in the document JSON.
    /// </summary>
    public class QWFont
    {
        public string Name { get; set; } = "Segoe UI";
        public float Size { get; set; } = 9F;
        public bool Bold { get; set; }
        public bool Italic { get; set; }
        public bool Underline { get; set; }

        /// <summary>
        /// A shallow copy, which is still independent because every property is a value type or a
        /// string.
        /// </summary>
        public QWFont Clone() => (QWFont)MemberwiseClone();

        public QWFont FromFont(Font font)
        {
            Name = font.Name;
            // SizeInPoints gives points whatever unit the font was made in, matching the
            // GraphicsUnit.Point used by ToFont.
            Size = font.SizeInPoints;
            Bold = font.Bold;
            Italic = font.Italic;
            Underline = font.Underline;
            return this;
        }

        public Font ToFont()
        {
            // When all three flags are false the result is 0, which is FontStyle.Regular. With
            // Bold and Underline set, the style is Bold | Underline.
            var style = (Bold ? FontStyle.Bold : 0) | (Italic ? FontStyle.Italic : 0) | (Underline ? FontStyle.Underline : 0);
            return new Font(Name, Size, style, GraphicsUnit.Point);
        }
    }

    public class QWTextElement : IQWDocumentElement
    {
        public string Name { get; set; }
        public string Text { get; set; } = string.Empty;
        public QWElementAlignments Alignment { get; set; }
        public QWFont Font { get; set; } = new QWFont();
        public QWColor BackgroundColor { get; set; } = new QWColor();
        public QWColor TextColor { get; set; } = new QWColor();
    }

    public class QWImageElement : IQWDocumentElement
    {
        public string Name { get; set; }
        public string ImagePath { get; set; }
        public int WidthPercentage { get; set; } = 100;
        public QWElementAlignments ImageAlignment { get; set; }
    }

    public class QWTableElement : IQWDocumentElement
    {
        public string Name { get; set; }
        public QWTableSettings Settings { get; set; } = new QWTableSettings();
        public QWTableRow HeaderRow { get; set; } = new QWTableRow();
        public List<QWTableRow> Rows { get; set; } = new List<QWTableRow>();
        public List<QWTableColumnSizeSpec> ColumnSizeSpecs { get; set; } = new List<QWTableColumnSizeSpec>();
    }

    public class QWTableRow
    {
        public int RowIndex { get; set; }
        public List<QWTableCell> Cells { get; set; } = new List<QWTableCell>();
    }

    public class QWTableCell
    {
        public int ColumnIndex { get; set; }
        public QWColor BackgroundColor { get; set; } = new QWColor();
        public QWTextElement TextValue { get; set; }
        public QWImageElement ImageValue { get; set; }
    }

    public class QWTableSettings
    {
        public bool ShowGridLines { get; set; } = true;
        public bool ShowHeaders { get; set; } = true;
        public QWFont Font { get; set; } = new QWFont();
    }

    public class QWTableColumnSizeSpec
    {
        public int ColumnIndex { get; set; }
        /// <summary>
        /// 0 lets the column take a share of the width left over.
        /// </summary>
        public int WidthPercentage { get; set; }
    }

    /// <summary>
    /// The application and view a document is filled from, and the values read for it, kept by
    /// token so each is read or asked only once.
    /// </summary>
    public class QWApplicationData
    {
        public string FileName { get; set; }
        public string ViewName { get; set; }
        public string Title { get; set; }
        /// <summary>
        /// The only string here that defaults to empty; the others start as null.
        /// </summary>
        public string Identifier { get; set; } = string.Empty;
        public string FirstRecordDate { get; set; }
        public string FirstRecordTime { get; set; }
        public string LastRecordDate { get; set; }
        public string LastRecordTime { get; set; }
        /// <summary>
        /// Get-only, so callers fill these dictionaries but cannot replace them.
        /// </summary>
        public Dictionary<string, string> Prompts { get; } = new Dictionary<string, string>();
        public Dictionary<string, string> Variables { get; } = new Dictionary<string, string>();
        public Dictionary<string, string> ViewFilters { get; } = new Dictionary<string, string>();
        public Dictionary<string, QWStatisticValue> Statistics { get; } = new Dictionary<string, QWStatisticValue>();
    }
}
