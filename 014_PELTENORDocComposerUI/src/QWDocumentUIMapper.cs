/*
 * Converts between the composer's on-screen document elements and the QWDocument model, in both
 * directions. MapDocumentToUI turns each model element into a text, image or table control and
 * hands it to the DocumentController for the body, header or footer section. MapUIToDocument reads
 * the controller's three sections back into a new QWDocument built from the shared
 * ComposerDialog.DocumentProperties. Most of the work is in tables: grid columns, header cells,
 * column size specs kept in column Tags and image info kept in cell Tags are translated field by
 * field, so an export followed by an import rebuilds an equivalent grid. Paired alignment and font
 * helpers serve both directions.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using PELTENOR.DocComposer.UI.Controls;

namespace PELTENOR.DocComposer.UI
{
    internal class QWDocumentUIMapper
    {
        /// <summary>
        /// Target of every Add*Element call on import and source of every Get*Elements call on
        /// export.
        /// </summary>
        private readonly DocumentController _documentController;
        public QWDocumentUIMapper(DocumentController documentController)
        {
            _documentController = documentController;
        }
        /// <summary>
        /// Adds the sections in body, header, footer order inside a UiFreezeScope over the parent
        /// form and its children. UpdateAllImageCells runs only after that scope has ended, and
        /// then one element is activated. The activated element is the first body element; if the
        /// body is empty it is the first header element, otherwise the first footer element.
        /// Example: a document with no body and two header elements activates the first header
        /// element. An empty document activates nothing.
        /// </summary>
        public void MapDocumentToUI(QWDocument document)
        {
            BaseDocumentElement firstElement = null;

            using (new UiFreezeScope(_documentController.ParentForm, includeChildren: true))
            {
                foreach (var element in document.BodyElements)
                {
                    var uiElement = MapDocumentElementToUIElement(element);
                    _documentController.AddBodyElement(uiElement);

                    if (firstElement == null)
                        firstElement = uiElement;
                }

                foreach (var element in document.HeaderElements)
                {
                    var uiElement = MapDocumentElementToUIElement(element);
                    _documentController.AddHeaderElement(uiElement);

                    if (firstElement == null)
                        firstElement = uiElement;
                }

                foreach (var element in document.FooterElements)
                {
                    var uiElement = MapDocumentElementToUIElement(element);
                    _documentController.AddFooterElement(uiElement);

                    if (firstElement == null)
                        firstElement = uiElement;
                }
            }

            _documentController.UpdateAllImageCells();

            if (firstElement != null)
                firstElement.IsActive = true;
        }
        /// <summary>
        /// Reads the sections in header, body, footer order, which differs from the body-first
        /// import order. Each mapped element is appended to a document whose document-level
        /// properties come from ComposerDialog.DocumentProperties.
        /// </summary>
        public QWDocument MapUIToDocument()
        {
            var document =  ComposerDialog.DocumentProperties.ToQWDocument();

            foreach(var element in _documentController.GetHeaderElements())
            {
                document.AddHeaderElement(MapUIElementToDocumentElement(element));
            }
            foreach (var element in _documentController.GetBodyElements())
            {
                document.AddBodyElement(MapUIElementToDocumentElement(element));
            }
            foreach (var element in _documentController.GetFooterElements())
            {
                document.AddFooterElement(MapUIElementToDocumentElement(element));
            }

            return document;
        }
        /// <summary>
        /// Dispatches on the control's runtime type. Any type other than the three handled here
        /// throws InvalidOperationException naming that type, so a new element kind needs a case
        /// here and in MapDocumentElementToUIElement.
        /// </summary>
        private IQWDocumentElement MapUIElementToDocumentElement(BaseDocumentElement element)
        {
            switch (element)
            {
                case TextDocumentElement te:
                    return MapTextElement(te);
                case ImageDocumentElement ie:
                    return MapImageElement(ie);
                case TableDocumentElement tbe:
                    return MapTableElement(tbe);
                default:
                    throw new InvalidOperationException($"Unknown document element type. {element.GetType()}");
            }
        }
        /// <summary>
        /// Builds the table model from the grid: settings, body rows, a separate header row taken
        /// from the column headers, and one size spec per column.
        /// </summary>
        private QWTableElement MapTableElement(TableDocumentElement tableElement)
        {
            return new QWTableElement()
            {
                Name = tableElement.ElementName,
                Settings = MapTableSettings(tableElement),
                Rows = MapTableRows(tableElement),
                HeaderRow = MapTableHeaderRow(tableElement),
                ColumnSizeSpecs = MapTableColumnSizeSpecs(tableElement),
            };
        }

        private List<QWTableColumnSizeSpec> MapTableColumnSizeSpecs(TableDocumentElement tableElement)
        {
            var specs = new List<QWTableColumnSizeSpec>();
            foreach(DataGridViewColumn column in tableElement.GridElement.Columns)
            {
                // Column Tags hold a ColumnSizeSpec; a column without one is treated as Fill at
                // 100.
                ColumnSizeSpec columnSpec = column.Tag as ColumnSizeSpec;
                if (columnSpec == null)
                {
                    columnSpec = new ColumnSizeSpec(column.Index, ColumnSizeMode.Fill, 100);
                }

                // Only Percentage mode carries a width; Fill is written as 0, which the import
                // side reads back as Fill. Example: a Percentage column at 30 exports 30 and
                // re-imports as Percentage 30, while a Fill column exports 0.
                specs.Add(new QWTableColumnSizeSpec()
                {
                    ColumnIndex = column.Index,
                    WidthPercentage = columnSpec.Mode == ColumnSizeMode.Percentage ? columnSpec.Percentage : 0
                });
            }
            return specs;
        }

        /// <summary>
        /// The header row is built from the column headers, one cell per column in Columns order.
        /// It always carries RowIndex 0, separately from the body rows, which take their own grid
        /// indices.
        /// </summary>
        private QWTableRow MapTableHeaderRow(TableDocumentElement tableElement)
        {
            var row = new QWTableRow() { RowIndex = 0 };
            foreach (DataGridViewColumn column in tableElement.GridElement.Columns)
            {
                row.Cells.Add(MapTableHeader(column));
            }

            return row;
        }

        private List<QWTableRow> MapTableRows(TableDocumentElement tableElement)
        {
            var rows =  new List<QWTableRow>();

            foreach(DataGridViewRow gridRow in tableElement.GridElement.Rows)
            {
                rows.Add(MapTableRow(gridRow));
            }

            return rows;
        }
        /// <summary>
        /// RowIndex is the grid's row index, and each cell keeps its grid ColumnIndex so the import
        /// side can place it by index.
        /// </summary>
        private QWTableRow MapTableRow(DataGridViewRow row)
        {
            var qwRow = new QWTableRow() { RowIndex = row.Index };

            foreach (DataGridViewCell cell in row.Cells)
            {
                qwRow.Cells.Add(MapTableCell(cell));
            }

            return qwRow;
        }

        /// <summary>
        /// Background color comes from the cell's own Style, not InheritedStyle, so a cell with no
        /// color of its own exports the unset color rather than the grid default.
        /// </summary>
        private QWTableCell MapTableCell(DataGridViewCell cell)
        {
            var qwCell = new QWTableCell()
            {
                ColumnIndex = cell.ColumnIndex,
                BackgroundColor = new QWColor(cell.Style.BackColor),
            };
            // A string value is checked before the cell type, and this order matters. Only a
            // non-string value in a DataGridViewImageCell is exported as an image. Every other
            // cell, including one whose value is null, is exported as text.
            if (cell.Value is string)
            {
                qwCell.TextValue = MapTableCellTextValue(cell);
            }
            else if (cell is DataGridViewImageCell)
            {
                qwCell.ImageValue = MapTableCellImageValue(cell);
            }
            else
            {
                qwCell.TextValue = MapTableCellTextValue(cell);
            }

            return qwCell;
        }

        /// <summary>
        /// Reads the TableCellImageInfo that the import side stored in the cell's Tag. Only the
        /// path, the width and the alignment are exported, not the image shown in the cell.
        /// </summary>
        private QWImageElement MapTableCellImageValue(DataGridViewCell cell)
        {
            TableCellImageInfo imageInfo = cell.Tag as TableCellImageInfo;
            return new QWImageElement()
            {
                ImagePath = imageInfo.ImagePath,
                WidthPercentage = imageInfo.WidthPercentage,
                ImageAlignment = MapCellAlignmentToQWElementAlignment(cell.InheritedStyle.Alignment),
            };
        }

        /// <summary>
        /// Header alignment and font come from InheritedStyle, so grid-wide header defaults are
        /// captured. Back and fore colors come from the header cell's own Style and stay unset
        /// unless that column set them.
        /// </summary>
        private QWTableCell MapTableHeader(DataGridViewColumn column)
        {
            return new QWTableCell()
            {
                BackgroundColor = new QWColor(column.HeaderCell.Style.BackColor),
                ColumnIndex = column.Index,
                TextValue = new QWTextElement()
                {
                    Text = column.HeaderText,
                    Alignment = MapCellAlignmentToQWElementAlignment(column.HeaderCell.InheritedStyle.Alignment),
                    Font = MapFontToQWFont(column.HeaderCell.InheritedStyle.Font),
                    TextColor = new QWColor(column.HeaderCell.Style.ForeColor),
                },
            };
        }

        /// <summary>
        /// A null value becomes an empty string; any other value goes through ToString with its
        /// line endings normalized. Alignment and font are resolved through InheritedStyle, but
        /// ForeColor is taken only from the cell's own Style.
        /// </summary>
        private QWTextElement MapTableCellTextValue(DataGridViewCell cell)
        {
            return new QWTextElement()
            {
                    Text = (cell.Value?.ToString()?.NormalizeNewLines()) ?? string.Empty,
                    Alignment = MapCellAlignmentToQWElementAlignment(cell.InheritedStyle.Alignment),
                    Font = MapFontToQWFont(cell.InheritedStyle.Font),
                    TextColor = new QWColor(cell.Style.ForeColor)
                };
        }

        /// <summary>
        /// Any border style other than None counts as grid lines shown. The import side always
        /// restores Single, so a Raised grid, for example, comes back as Single.
        /// </summary>
        private QWTableSettings MapTableSettings(TableDocumentElement tableElement)
        {
            return new QWTableSettings()
            {
                ShowGridLines = !(tableElement.GridElement.CellBorderStyle == DataGridViewCellBorderStyle.None),
                ShowHeaders = tableElement.GridElement.ColumnHeadersVisible,
                Font = MapFontToQWFont(tableElement.Font),
            };
        }

        private QWImageElement MapImageElement(ImageDocumentElement imageElement)
        {
            return new QWImageElement()
            {
                Name = imageElement.ElementName,
                ImagePath = imageElement.ImagePath,
                WidthPercentage = imageElement.WidthPercentage,
                ImageAlignment = MapHorizontalAlignmentToQWElementAlignment(imageElement.ImageAlignment),
            };
        }

        /// <summary>
        /// Text, alignment, font and colors are read from the inner TextElement control, with the
        /// text's line endings normalized.
        /// </summary>
        private QWTextElement MapTextElement(TextDocumentElement textElement)
        {
            return new QWTextElement()
            {
                Text = textElement.TextElement.Text.NormalizeNewLines(),
                Name = textElement.ElementName,
                Alignment = MapHorizontalAlignmentToQWElementAlignment(textElement.TextElement.TextAlign),
                Font = MapFontToQWFont(textElement.TextElement.Font),
                BackgroundColor = new QWColor(textElement.TextElement.BackColor),
                TextColor = new QWColor(textElement.TextElement.ForeColor),
            };
        }
        /// <summary>
        /// Only the horizontal part of the grid alignment is kept: MiddleCenter and BottomCenter
        /// both become Center. NotSet and any other value fall back to Left.
        /// </summary>
        private QWElementAlignments MapCellAlignmentToQWElementAlignment(DataGridViewContentAlignment cellAlignment)
        {
            switch (cellAlignment)
            {
                case DataGridViewContentAlignment.TopLeft:
                case DataGridViewContentAlignment.MiddleLeft:
                case DataGridViewContentAlignment.BottomLeft:
                    return QWElementAlignments.Left;
                case DataGridViewContentAlignment.TopCenter:
                case DataGridViewContentAlignment.MiddleCenter:
                case DataGridViewContentAlignment.BottomCenter:
                    return QWElementAlignments.Center;
                case DataGridViewContentAlignment.TopRight:
                case DataGridViewContentAlignment.MiddleRight:
                case DataGridViewContentAlignment.BottomRight:
                    return QWElementAlignments.Right;
                default:
                    return QWElementAlignments.Left;
            }
        }
        /// <summary>
        /// The reverse mapping always picks the Top row, so a MiddleRight cell exported as Right
        /// comes back as TopRight. Unknown values become TopLeft.
        /// </summary>
        private DataGridViewContentAlignment MapQWElementAlignmentToCellAlignment(QWElementAlignments elementAlignment)
        {
            switch (elementAlignment)
            {
                case QWElementAlignments.Left:
                    return DataGridViewContentAlignment.TopLeft;
                case QWElementAlignments.Center:
                    return DataGridViewContentAlignment.TopCenter;
                case QWElementAlignments.Right:
                    return DataGridViewContentAlignment.TopRight;
                default:
                    return DataGridViewContentAlignment.TopLeft;
            }
        }
        private QWElementAlignments MapHorizontalAlignmentToQWElementAlignment(HorizontalAlignment alignment)
        {
            switch (alignment)
            {
                case HorizontalAlignment.Left:
                    return QWElementAlignments.Left;
                case HorizontalAlignment.Center:
                    return QWElementAlignments.Center;
                case HorizontalAlignment.Right:
                    return QWElementAlignments.Right;
                default:
                    return QWElementAlignments.Left;
            }
        }
        /// <summary>
        /// Inverse of MapHorizontalAlignmentToQWElementAlignment; together they return Left, Center
        /// and Right unchanged, and any other value ends up as Left.
        /// </summary>
        private HorizontalAlignment MapQWElementAlignmentToHorizontalAlignment(QWElementAlignments alignment)
        {
            switch (alignment)
            {
                case QWElementAlignments.Left:
                    return HorizontalAlignment.Left;
                case QWElementAlignments.Center:
                    return HorizontalAlignment.Center;
                case QWElementAlignments.Right:
                    return HorizontalAlignment.Right;
                default:
                    return HorizontalAlignment.Left;
            }
        }

        /// <summary>
        /// The name is copied to both the wrapper's ElementName and the inner control's Name.
        /// Colors are assigned only when the model color is non-empty, otherwise the control keeps
        /// its own defaults. A null font falls back to the default from MapQWFontToFont.
        /// </summary>
        private TextDocumentElement MapQWTextElementToTextDocumentElement(QWTextElement element)
        {
            var textElement = new TextDocumentElement();
            textElement.ElementName = element.Name;
            textElement.TextElement.Text = element.Text.NormalizeNewLines();
            textElement.TextElement.Name = element.Name;
            textElement.TextElement.TextAlign = MapQWElementAlignmentToHorizontalAlignment(element.Alignment);
            textElement.TextElement.Font = MapQWFontToFont(element.Font);
            if (!element.BackgroundColor.IsEmpty)
                textElement.TextElement.BackColor = element.BackgroundColor.ToColor();
            if (!element.TextColor.IsEmpty)
                textElement.TextElement.ForeColor = element.TextColor.ToColor();

            return textElement;
        }
        private ImageDocumentElement MapQWImageElementToImageDocumentElement(QWImageElement element)
        {
            return new ImageDocumentElement()
            {
                Name = element.Name,
                ImagePath = element.ImagePath,
                WidthPercentage = element.WidthPercentage,
                ImageAlignment = MapQWElementAlignmentToHorizontalAlignment(element.ImageAlignment),
            };
        }
        /// <summary>
        /// Header columns must be created before the rows, because Rows.Add in the cell mapper
        /// creates one cell per existing column and cells are then addressed by ColumnIndex.
        /// StartAutoSizingColumns is called last, once both columns and rows are in place.
        /// </summary>
        private TableDocumentElement MapQWTableElementToTableDocumentElement(QWTableElement element)
        {
            var tableElement = new TableDocumentElement()
            {
                ElementName = element.Name,
            };

            tableElement.GridElement.Name = element.Name;
            tableElement.GridElement.CellBorderStyle = element.Settings.ShowGridLines ? DataGridViewCellBorderStyle.Single : DataGridViewCellBorderStyle.None;
            tableElement.GridElement.ColumnHeadersVisible = element.Settings.ShowHeaders;

            MapQWHeaderCellsToTableDocumentElementHeader(element, tableElement);

            MapQWTableCellsToDocumentElementCells(element, tableElement);

            tableElement.StartAutoSizingColumns();

            return tableElement;
        }

        /// <summary>
        /// Each model row adds one empty grid row and fills it by ColumnIndex, so every ColumnIndex
        /// must fall within the columns created from the header row, or the Cells indexer throws.
        /// Cells are visited in column order. A cell with neither text nor image is left as the
        /// empty text cell that Rows.Add created.
        /// </summary>
        private void MapQWTableCellsToDocumentElementCells(QWTableElement element, TableDocumentElement tableDocumentElement)
        {
            foreach (var row in element.Rows)
            {
                int newRowIndex = tableDocumentElement.GridElement.Rows.Add();
                var orderedCells = row.Cells.OrderBy(c => c.ColumnIndex).ToList();
                foreach (var cell in orderedCells)
                {
                    // Text takes precedence when a cell has both a text value and an image value.
                    if (cell.TextValue != null)
                    {
                        tableDocumentElement.GridElement.Rows[newRowIndex].Cells[cell.ColumnIndex].Value = cell.TextValue.Text.NormalizeNewLines();
                        tableDocumentElement.GridElement.Rows[newRowIndex].Cells[cell.ColumnIndex].Style.Alignment = MapQWElementAlignmentToCellAlignment(cell.TextValue.Alignment);
                        tableDocumentElement.GridElement.Rows[newRowIndex].Cells[cell.ColumnIndex].Style.Font = MapQWFontToFont(cell.TextValue.Font);
                        // Selection colors are set to the same values as the normal colors, so a
                        // selected cell keeps its look. Null or empty colors leave the column's
                        // defaults in place.
                        if (cell.BackgroundColor != null && !cell.BackgroundColor.IsEmpty)
                        {
                            tableDocumentElement.GridElement.Rows[newRowIndex].Cells[cell.ColumnIndex].Style.BackColor = cell.BackgroundColor.ToColor();
                            tableDocumentElement.GridElement.Rows[newRowIndex].Cells[cell.ColumnIndex].Style.SelectionBackColor = cell.BackgroundColor.ToColor();
                        }

                        if (cell.TextValue.TextColor != null && !cell.TextValue.TextColor.IsEmpty)
                        {
                            tableDocumentElement.GridElement.Rows[newRowIndex].Cells[cell.ColumnIndex].Style.ForeColor = cell.TextValue.TextColor.ToColor();
                            tableDocumentElement.GridElement.Rows[newRowIndex].Cells[cell.ColumnIndex].Style.SelectionForeColor = cell.TextValue.TextColor.ToColor();
                        }
                    }
                    else if (cell.ImageValue != null)
                    {
                        // The existing text cell is replaced by a new image cell. Its style is
                        // cloned so that any style already on the cell is kept and only the
                        // alignment changes.
                        var currentCell = tableDocumentElement.GridElement.Rows[newRowIndex].Cells[cell.ColumnIndex];
                        var currentColumn = tableDocumentElement.GridElement.Columns[cell.ColumnIndex];
                        var newCellStyle = currentCell.Style.Clone();
                        newCellStyle.Alignment = MapQWElementAlignmentToCellAlignment(cell.ImageValue.ImageAlignment);

                        DataGridViewImageCell newImageCell = new DataGridViewImageCell()
                        {
                            ImageLayout = DataGridViewImageCellLayout.Zoom,
                            Style = newCellStyle,
                        };
                        var imageHandler = new QWDocumentImageHandler(cell.ImageValue.ImagePath, ComposerDialog.DocumentProperties.ApplicationFileName);
                        // A DataGridViewImageCell otherwise draws a placeholder image for a null
                        // value; clearing NullValue leaves the cell blank while Value is null.
                        newImageCell.Style.NullValue = null;
                        // MapTableCellImageValue reads this Tag back on export, so the path and
                        // width survive a round trip independently of the displayed image.
                        newImageCell.Tag = new TableCellImageInfo()
                        {
                            ImagePath = cell.ImageValue.ImagePath,
                            WidthPercentage = cell.ImageValue.WidthPercentage,
                        };

                        // Assigning into the Cells collection swaps the cell type in place at this
                        // row and column.
                        tableDocumentElement.GridElement.Rows[newRowIndex].Cells[cell.ColumnIndex] = newImageCell;
                    }
                }
            }
        }

        /// <summary>
        /// Builds one DataGridViewTextBoxColumn per header cell, in ColumnIndex order; every header
        /// cell must have a non-null TextValue.
        /// </summary>
        private void MapQWHeaderCellsToTableDocumentElementHeader(QWTableElement element, TableDocumentElement tableDocumentElement)
        {
            var orderedHeaderCells = element.HeaderRow.Cells.OrderBy(c => c.ColumnIndex).ToList();
            // store size specs
            Dictionary<int, QWTableColumnSizeSpec> sizeSpecs = element.ColumnSizeSpecs?.ToDictionary(c => c.ColumnIndex,c => c) ?? new Dictionary<int, QWTableColumnSizeSpec>();

            foreach (var headerCell in orderedHeaderCells)
            {
                // Columns are made not sortable, so the row order stays as imported.
                var newColumn = new DataGridViewTextBoxColumn()
                {
                    HeaderText = headerCell.TextValue.Text,
                    Name = headerCell.TextValue.Text,
                    SortMode = DataGridViewColumnSortMode.NotSortable,
                    CellTemplate = new DataGridViewTextBoxCell()
                };

                // Size specs are looked up by column index. The ToDictionary above throws if two
                // specs share an index, and a missing spec list gives an empty dictionary. A width
                // above 0 means Percentage at that width, 0 or less means Fill with that value,
                // and a column without any spec gets Fill at 100, the same default the export side
                // uses.
                if (sizeSpecs.TryGetValue(headerCell.ColumnIndex, out var sizeSpec)){
                    newColumn.Tag = new ColumnSizeSpec(headerCell.ColumnIndex, (sizeSpec.WidthPercentage > 0) ? ColumnSizeMode.Percentage : ColumnSizeMode.Fill, sizeSpec.WidthPercentage);
                }
                else
                {
                    newColumn.Tag = new ColumnSizeSpec(headerCell.ColumnIndex,ColumnSizeMode.Fill, 100);
                }

                newColumn.HeaderCell.Style.Alignment = MapQWElementAlignmentToCellAlignment(headerCell.TextValue.Alignment);
                newColumn.HeaderCell.Style.Font = MapQWFontToFont(headerCell.TextValue.Font);
                newColumn.HeaderCell.Style.WrapMode = DataGridViewTriState.True;

                // Colors apply only when the model sets them, otherwise the grid's header defaults
                // show through.
                if (!headerCell.TextValue.TextColor.IsEmpty)
                    newColumn.HeaderCell.Style.ForeColor = headerCell.TextValue.TextColor.ToColor();

                if (!headerCell.BackgroundColor.IsEmpty)
                    newColumn.HeaderCell.Style.BackColor = headerCell.BackgroundColor.ToColor();

                // store the original header background color in style's Tag to avoid recoloring user colors
                newColumn.HeaderCell.Style.Tag = new QWColor(newColumn.HeaderCell.Style.BackColor.IsEmpty 
                    ? tableDocumentElement.GridElement.ColumnHeadersDefaultCellStyle.BackColor 
                    : newColumn.HeaderCell.Style.BackColor
                );

                // The column's cell template takes the header's alignment, font and wrapping, so
                // cells created for this column start with the header's text formatting before
                // per-cell styles are applied.
                newColumn.CellTemplate.Style.Alignment = MapQWElementAlignmentToCellAlignment(headerCell.TextValue.Alignment);
                newColumn.CellTemplate.Style.Font = MapQWFontToFont(headerCell.TextValue.Font);
                newColumn.CellTemplate.Style.WrapMode = DataGridViewTriState.True;

                tableDocumentElement.GridElement.Columns.Add(newColumn);
            }
        }
        /// <summary>
        /// Import-side dispatch, mirroring MapUIElementToDocumentElement; unknown model types throw
        /// InvalidOperationException.
        /// </summary>
        private BaseDocumentElement MapDocumentElementToUIElement(IQWDocumentElement element)
        {
            switch (element)
            {
                case QWTextElement te:
                    return MapQWTextElementToTextDocumentElement(te);
                case QWImageElement ie:
                    return MapQWImageElementToImageDocumentElement(ie);
                case QWTableElement tbe:
                    return MapQWTableElementToTableDocumentElement(tbe);
                default:
                    throw new InvalidOperationException($"Unknown document element type. {element.GetType()}");
            }
        }

        private QWFont MapFontToQWFont(Font font)
        {
            return new QWFont().FromFont(font);
        }

        /// <summary>
        /// A null model font yields Segoe UI at 9 points, regular; every call creates a new Font
        /// instance.
        /// </summary>
        private Font MapQWFontToFont(QWFont qwFont)
        {
            if (qwFont != null)
                return qwFont.ToFont();

            return new System.Drawing.Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point);
        }
    }
}
