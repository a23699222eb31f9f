/*
 * Builds a Syncfusion WordDocument from either an existing Word file on disk or an in-memory
 * QWDocument model, fills it with application data and saves it. The WordDocument property creates
 * the document lazily on first access and caches it. From a model, CreateDocument walks the
 * header, body and footer elements and sends each one to the text, image or table exporter. Text
 * elements are split around <<...>> tokens, and each token becomes a style variable, a nested IF
 * field or a merge field. BindToData and ExportTo both reach the document through the lazy
 * property, and Dispose closes the cached document.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text.RegularExpressions;
using PELTENOR.Logging;
using Syncfusion.DocIO;
using Syncfusion.DocIO.DLS;
using Math = System.Math;

namespace PELTENOR.DocComposer
{
    /// <summary>
    /// Each constructor sets only one source, either the file path or the model, and the
    /// WordDocument property decides which one to use by checking which field is set.
    /// </summary>
    public class QWDocumentWordProcessor : IQWDocumentProcessor, IDisposable
    {
        /// <summary>
        /// The lazy +? quantifier makes "&lt;&lt;A&gt;&gt; and &lt;&lt;B&gt;&gt;" give two matches
        /// rather than one match spanning both, and group 1 holds the inner text;
        /// "&lt;&lt;&gt;&gt;" is not a token because at least one character is required.
        /// </summary>
        private static readonly Regex WordFieldTokenRegex = new Regex("<<(.+?)>>", RegexOptions.Compiled | RegexOptions.CultureInvariant);
        
        /// <summary>
        /// Passed to every ExecutionTimer, which times each public and export method; _Logger is
        /// used only for the warning about a missing image.
        /// </summary>
        private static readonly QWLogger _TimingLogger = new QWLogger(typeof(QWDocumentWordProcessor), logPerformance: true);
        private static readonly QWLogger _Logger = new QWLogger(typeof(QWDocumentWordProcessor));
        
        private readonly string _wordDocumentPath;
        private readonly QWDocument _qwDocument;
        /// <summary>
        /// Null until the first read of WordDocument, and set back to null by Dispose after the
        /// document is closed.
        /// </summary>
        private WordDocument _wordDocument;
        private bool _disposed;

        static QWDocumentWordProcessor()
        {
            // The static constructor runs once per process, before the first instance or static
            // member of this type is used.
            ModuleInitializer.Initialize();
        }

        public WordDocument WordDocument
        {
            get
            {
                // A model source is turned into a new document here, and only on the first access
                // because the result is cached.
                if (_wordDocument is null && _qwDocument is not null)
                {
                    _wordDocument = CreateDocument();
                }

                // If the file does not exist, the field stays null and the next line throws; every
                // later access checks the file again.
                if (_wordDocument is null && !string.IsNullOrEmpty(_wordDocumentPath) && File.Exists(_wordDocumentPath))
                {
                    _wordDocument = new WordDocument(_wordDocumentPath, GetFormatTypeFromFilename(_wordDocumentPath));
                }

                return _wordDocument ?? throw new InvalidOperationException("Word document is not initialized");

            }
        }
        /// <summary>
        /// The extension is compared in lowercase, so "Report.DOTM" maps to Dotm, while ".doc", any
        /// other extension or no extension falls back to Docx; the same mapping chooses the load
        /// format and the save format.
        /// </summary>
        private FormatType GetFormatTypeFromFilename(string filePath)
        {
            var fileExtension = Path.GetExtension(filePath).ToLowerInvariant();
            switch (fileExtension)
            {
                case ".docx":
                    return FormatType.Docx;
                case ".docm":
                    return FormatType.Docm;
                case ".dotx":
                    return FormatType.Dotx;
                case ".dotm":
                    return FormatType.Dotm;
                default:
                    return FormatType.Docx; // Default to Docx format
            }
        }
        
        /// <summary>
        /// Splits IF token text on brace-delimited parts; _mergeFieldExtractor, with its default
        /// delimiters, is used only to split STYLE tokens.
        /// </summary>
        private readonly QWTokenExtractor _functionTokenExtractor = new QWTokenExtractor(startTokenChar: '{', endTokenChar: '}');
        private readonly QWTokenExtractor _mergeFieldExtractor = new QWTokenExtractor();

        // Constructors

        public QWDocumentWordProcessor(string wordDocumentPath)
        {
            // A path that is empty or only whitespace is rejected here and reported as
            // ArgumentNullException as well.
            if(string.IsNullOrWhiteSpace(wordDocumentPath))
                throw new ArgumentNullException(nameof(wordDocumentPath));
            
            _wordDocumentPath = wordDocumentPath;
        }

        public QWDocumentWordProcessor(QWDocument qwDocument)
        {
            if(qwDocument == null)
                throw new ArgumentNullException(nameof(qwDocument));
            
            _qwDocument = qwDocument;
        }

        // Public Interface
        private void EnsureNotDisposed()
        {
            if (_disposed)
            {
                throw new ObjectDisposedException("QWDocumentWordProcessor is already disposed");
            }
        }

        /// <summary>
        /// EnsureNotDisposed runs before the property is read, so a disposed processor throws
        /// instead of rebuilding a document; the method returns this so calls can be chained, as in
        /// BindToData(data).ExportTo(path).
        /// </summary>
        public IQWDocumentProcessor BindToData(QWApplicationData data)
        {
            return new ExecutionTimer(_TimingLogger, nameof(BindToData)).Using(logger =>
            {
                EnsureNotDisposed();
                var documentBinder = new QWToWordDataBinder(data, WordDocument);
                documentBinder.BindData();
                return this;
            })!;
        }

        public IQWDocumentProcessor ExportTo(string filePath)
        {
            return new ExecutionTimer(_TimingLogger, nameof(ExportTo)).Using(logger =>
            {
                logger.Log("[{name}] Exporting to: {filePath}", nameof(ExportTo), filePath);
                EnsureNotDisposed();
                // The save format comes from the target extension, so saving to "out.dotx" writes
                // a template and an unknown extension writes Docx.
                WordDocument.Save(filePath, GetFormatTypeFromFilename(filePath));
                return this;
            })!;
        }

        // Private Methods

        /// <summary>
        /// Create a temp document from a visual item list.
        /// </summary>
        /// <returns>A temp word document</returns>
        private WordDocument CreateDocument()
        {
            // The new document has a single section, and each element gets its own new paragraph
            // in the header, body or footer, in list order.
            return new ExecutionTimer(_TimingLogger, nameof(CreateDocument)).Using(logger =>
            {
                var newDoc = new WordDocument();
                var documentSection = newDoc.AddSection();
                documentSection.PageSetup.Orientation = FromQWDocumentPageOrientation(_qwDocument.Orientation);
                foreach (var element in _qwDocument.HeaderElements)
                {
                    var paragraph = documentSection.HeadersFooters.Header.AddParagraph();
                    ExportDocumentElement(element, paragraph);
                }
                foreach (var element in _qwDocument.BodyElements)
                {
                    var paragraph = documentSection.AddParagraph();
                    ExportDocumentElement(element, paragraph);
                }

                foreach (var element in _qwDocument.FooterElements)
                {
                    var paragraph = documentSection.HeadersFooters.Footer.AddParagraph();
                    ExportDocumentElement(element, paragraph);
                }
                return newDoc;
            })!;
        }

        /// <summary>
        /// Only Landscape is mapped; every other orientation value gives portrait.
        /// </summary>
        private PageOrientation FromQWDocumentPageOrientation(QWDocumentOrientation orientation)
        {
            return orientation switch
            {
                QWDocumentOrientation.Landscape => PageOrientation.Landscape,
                _ => PageOrientation.Portrait
            };
        }

        /// <summary>
        /// A null element or an unknown element type is logged and skipped, which leaves the
        /// paragraph created for it empty.
        /// </summary>
        private void ExportDocumentElement(IQWDocumentElement element, IWParagraph paragraph)
        {
            new ExecutionTimer(_TimingLogger, nameof(ExportDocumentElement)).Using(logger =>
            {
                switch (element)
                {
                    case QWTextElement textElement:
                        logger.Log("[{name}] Exporting text element: '{element}'", nameof(ExportDocumentElement), element.Name);
                        ExportTextElement(textElement, paragraph);
                        break;
                    case QWImageElement imageElement:
                        logger.Log("[{name}] Exporting image element: '{element}'", nameof(ExportDocumentElement), element.Name);
                        ExportImageElement(imageElement, paragraph);
                        break;
                    case QWTableElement tableElement:
                        logger.Log("[{name}] Exporting table element: '{element}'", nameof(ExportDocumentElement), element.Name);
                        ExportTableElement(tableElement, paragraph);
                        break;
                    default:
                        logger.Log("[{name}] Unknown element type: '{element}'", nameof(ExportDocumentElement), element?.Name ?? "null");
                        break;
                };
            });
        }

        /// <summary>
        /// Example: "Dear &lt;&lt;Name&gt;&gt;, hi" matches at index 5 with length 8, so "Dear " is
        /// appended as text, Name becomes a field, currentIndex moves to 13, and ", hi" is appended
        /// after the loop; every text run gets the element's formatting.
        /// </summary>
        private void ExportTextElement(QWTextElement textElement, IWParagraph paragraph)
        {
            new ExecutionTimer(_TimingLogger, nameof(ExportTextElement)).Using(logger =>
            {
                var elementText = textElement.Text;
                var font = textElement.Font;
                var backColor = textElement.BackgroundColor;
                var textColor = textElement.TextColor;
                var alignments = textElement.Alignment;
                
                var matches = WordFieldTokenRegex.Matches(elementText);
                int currentIndex = 0;

                foreach (Match match in matches)
                {
                    // Append text before the token
                    if (match.Index > currentIndex)
                    {
                        var beforeText = elementText.Substring(currentIndex, match.Index - currentIndex);
                        var beforeTextRange = paragraph.AppendText(beforeText);
                        ApplyFormatting(beforeTextRange.CharacterFormat, font, backColor, textColor);
                    }

                    // Extract the token text and append as a field
                    var fieldName = match.Groups[1].Value;

                    // A STYLE token yields null, so nothing is appended for it and there is no
                    // field to format.
                    var field = AppendWordField(paragraph, fieldName);
                    if (field is not null)
                    {
                        ApplyFieldFormatting(field, font, backColor, textColor);
                    }

                    // Moves past the whole <<...>> token, so the next piece of literal text starts
                    // right after the closing brackets.
                    currentIndex = match.Index + match.Length;
                }

                // Append any remaining text after the last token
                if (currentIndex < elementText.Length)
                {
                    var remainingText = elementText.Substring(currentIndex);
                    var remainingTextRange = paragraph.AppendText(remainingText);
                    ApplyFormatting(remainingTextRange.CharacterFormat, font, backColor, textColor);
                }

                // Run Alignment
                AlignParagraph(paragraph, alignments);
            });
        }

        /// <summary>
        /// The order matters: STYLE is checked first, then IF, and any token that neither one
        /// accepts becomes a merge field named with the untrimmed token text.
        /// </summary>
        private IWField AppendWordField(IWParagraph paragraph, string fieldName)
        {
            if (HandleStyle(paragraph, fieldName))
                return null;
            return HandleIfField(paragraph, fieldName)
                   ?? HandleMergeField(paragraph, fieldName);
        }
        
        /// <summary>
        /// The token is accepted only if it starts with "STYLE[" and ends with "]" (case ignored)
        /// and splits into at least two parts; it then stores the trimmed second part in the
        /// document variable "STYLE_" plus the first part. Returning false sends a malformed STYLE
        /// token on to the IF and merge-field handlers.
        /// </summary>
        private bool HandleStyle(IWParagraph paragraph, string fieldName)
        {
            if (!fieldName.StartsWith("STYLE[", StringComparison.OrdinalIgnoreCase))
                return false;
            if(!fieldName.EndsWith("]", StringComparison.OrdinalIgnoreCase))
                return false;
            var tokens = _mergeFieldExtractor.ExtractTokens(fieldName);
            if (tokens.Count < 2)
                return false;
            paragraph.Document.Variables["STYLE_" + tokens[0]] = tokens[1].Trim();
            return true;
        }
        
        private static IWField HandleMergeField(IWParagraph paragraph, string fieldName)
        {
            return paragraph.AppendField(fieldName, FieldType.FieldMergeField);
        }

        /// <summary>
        /// The trim affects only the local copy, so if this returns null the merge-field fallback
        /// still gets the original text; fewer than five brace parts also leads to that fallback.
        /// </summary>
        private IWField HandleIfField(IWParagraph paragraph, string fieldName)
        {
            fieldName = fieldName.Trim();
            if (!IsFieldCode("IF", fieldName))
                return null;
            
            var tokens = _functionTokenExtractor.ExtractTokens(fieldName);
            if (tokens.Count < 5)
                return null;

            // The IF field is appended with an empty code, and InsertIfFieldCode then sets "IF "
            // and inserts the operands and results as separate paragraph items after it.
            var ifField = paragraph.AppendField(string.Empty, FieldType.FieldIf) as WIfField;
            InsertIfFieldCode(paragraph, ifField, tokens);
            return ifField;
        }

        /// <summary>
        /// Examples: "IF {A}" and "IF{A}" pass, "IFX {A}" fails because X is neither whitespace nor
        /// '{', and "IF" alone fails because nothing follows it.
        /// </summary>
        private static bool IsFieldCode( string fieldCode, string fieldName)
        {
            //Check that the field name starts with the field code.
            if (!fieldName.StartsWith(fieldCode, StringComparison.OrdinalIgnoreCase))
                return false;

            var currentIndex = fieldCode.Length;
            // Check whether there no characters ( in case if we removed the white space ) next to the field code or more than one white space.
            while (currentIndex < fieldName.Length && char.IsWhiteSpace(fieldName[currentIndex]))
            {
                currentIndex++;
            }

            //Check the next token followed by { is exists or not.
            return currentIndex < fieldName.Length && fieldName[currentIndex] == '{' ;
        }
        
        /// <summary>
        /// The parts are read as 0 left operand, 1 operator, 2 right operand, 3 true result and 4
        /// false result; the +1 and the ++ below put the first inserted piece two items after the
        /// field entity, and each helper then advances fieldIndex so the pieces follow one another
        /// in order.
        /// </summary>
        private static void InsertIfFieldCode(IWParagraph paragraph, WField field, List<string> tokens)
        {
            var fieldIndex = paragraph.Items.IndexOf(field) + 1;
            //Complex field is always started with IF statement
            field.FieldCode = "IF ";
            //Increase the field character index to proceed through other field elements.
            fieldIndex++;
            // Insert left value of the expression
            InsertIfFieldMergeField(tokens[0], ref fieldIndex, paragraph);
            // Insert condition between left and right operands of expression
            InsertIfFieldText( $" {tokens[1]} ", ref fieldIndex, paragraph);
            // Insert right value of the expression
            if (DocumentTokens.IsDocumentToken(tokens[2]))
            {
                // A right operand that is a document token becomes a nested merge field followed
                // by a space; a literal is written as text with a space on each side.
                InsertIfFieldMergeField(tokens[2], ref fieldIndex, paragraph);
                InsertIfFieldText( " ", ref fieldIndex, paragraph);
            }
            else
            {
                InsertIfFieldText( $" {tokens[2]} ", ref fieldIndex, paragraph);
            }
            //Parse content of 'True' and 'False'. Add star before and after, if 'True'
            // or 'False' parameter are not enclosed into fields.
            if (DocumentTokens.IsDocumentToken(tokens[3]))
            {
                InsertIfFieldMergeField(tokens[3], ref fieldIndex, paragraph);
                InsertIfFieldText( " ", ref fieldIndex, paragraph);
            }
            else
            {
                // For a literal result, any occurrence of the operator text is replaced by a space
                // and double quotes become single quotes before the text is quoted; with operator
                // "=" and result a="b" this gives " \"a 'b'\" ".
                InsertIfFieldText(" \"" + tokens[3].Replace(tokens[1], " ").Replace("\"", "'") + "\" ", ref fieldIndex, paragraph);
            }
            if (DocumentTokens.IsDocumentToken(tokens[4]))
            {
                // A false result that is a field gets no trailing space because nothing follows it
                // in the field code.
                InsertIfFieldMergeField(tokens[4], ref fieldIndex, paragraph);
            }
            else
            {
                InsertIfFieldText(" \"" + tokens[4].Replace(tokens[1], " ").Replace("\"", "'") + "\" ", ref fieldIndex, paragraph);
            }
        }
        
        /// <summary>
        /// The text is inserted at fieldIndex and the index moves by one, so the next piece goes
        /// directly after this one.
        /// </summary>
        private static void InsertIfFieldText(string text, ref int fieldIndex, IWParagraph paragraph)
        {
            var textRange = new WTextRange(paragraph.Document) { Text = text };
            paragraph.Items.Insert(fieldIndex, textRange);
            fieldIndex++;
        }
        
        /// <summary>
        /// The merge field is built in a scratch paragraph and its first child is moved into the
        /// target; fieldIndex then advances by the scratch paragraph's item count, which was read
        /// before the move.
        /// </summary>
        private static void InsertIfFieldMergeField(string fieldName, ref int fieldIndex, IWParagraph paragraph)
        {
            var tempParagraph = new WParagraph(paragraph.Document);
            tempParagraph.AppendField(fieldName, FieldType.FieldMergeField);

            var itemCount = tempParagraph.ChildEntities.Count;
            paragraph.ChildEntities.Insert(fieldIndex, tempParagraph.ChildEntities[0]);
            fieldIndex += itemCount;
        }
        
        /// <summary>
        /// Walks the siblings that follow the field and formats each text range until it reaches
        /// the FieldSeparator mark, so only the field-code runs are formatted; the loop also stops
        /// when there is no next sibling.
        /// </summary>
        private void ApplyFieldFormatting(IWField field, QWFont font, QWColor backColor, QWColor textColor)
        {
            //Iterate through other elements of the field. Those field elements lie between FieldStart and FieldEnd element in the paragraph.
            var fieldElement = field as IEntity;
            while (fieldElement.NextSibling is not null)
            {
                if (fieldElement is WTextRange)
                    ApplyFormatting((fieldElement as WTextRange).CharacterFormat, font, backColor, textColor);
                else if (fieldElement is WFieldMark)
                {
                    //Break the loop when the end of the field code is encountered.
                    if ((fieldElement as WFieldMark).Type == FieldMarkType.FieldSeparator)
                        break;
                }
                //Move to next field element.
                fieldElement = fieldElement.NextSibling;
            }
        }

        /// <summary>
        /// An empty background or text color leaves the current color unchanged, while font name,
        /// size, bold, italic and underline are always overwritten; underline true maps to Single
        /// and false maps to None.
        /// </summary>
        private void ApplyFormatting(WCharacterFormat format, QWFont font, QWColor backColor, QWColor textColor)
        {
            if(!backColor.IsEmpty)
                format.TextBackgroundColor = backColor.ToColor();
            if(!textColor.IsEmpty)
                format.TextColor = textColor.ToColor();
            format.FontName = font.Name;
            format.FontSize = font.Size;
            format.Bold = font.Bold;
            format.Italic = font.Italic;
            format.UnderlineStyle = font.Underline ? UnderlineStyle.Single : UnderlineStyle.None;
        }

        /// <summary>
        /// If the image file is missing, a warning is logged and the method returns, leaving the
        /// paragraph empty.
        /// </summary>
        private void ExportImageElement(QWImageElement imageElement, IWParagraph paragraph)
        {
            new ExecutionTimer(_TimingLogger, nameof(ExportImageElement)).Using(logger =>
            {
                var imagePathHandle = new QWDocumentImageHandler(imageElement.ImagePath, _qwDocument.ApplicationFileName);
                var alignments = imageElement.ImageAlignment;
                var widthPercentage = imageElement.WidthPercentage;
                
                var imagePath = imagePathHandle.AbsoluteImagePath;
                if (!File.Exists(imagePath))
                {
                    _Logger.LogWarning("[{name}] Image file not found: '{imagePath}' while processing element '{imageElement}'", nameof(ExportImageElement), imagePath, imageElement.Name);
                    return;
                }
                float paragraphWidth;
                // Inside a table cell, the available width is the cell width minus its left and
                // right padding; anywhere else it is the client width of the paragraph's section.
                if (paragraph.Owner is WTableCell)
                {
                    var cell = (WTableCell)paragraph.Owner;

                    paragraphWidth = cell.Width - cell.CellFormat.Paddings.Left - cell.CellFormat.Paddings.Right;
                }
                else
                {
                    paragraphWidth = GetSectionFromParagraph(paragraph).PageSetup.ClientWidth;
                }

                // The using block disposes the loaded image when the block ends, after the picture
                // has been appended and sized.
                using (var sourceImage = imagePathHandle.LoadImageNoLock(100, 0, 2))
                {
                    // Scale down only (never stretch)
                    paragraphWidth = Math.Min(sourceImage.Width, paragraphWidth);

                    // Example: a client width of 450, a 1200x600 image and 50% give
                    // min(1200,450)=450, a width of 225 and, with an aspect ratio of 0.5, a height
                    // of 112.5; a 300x150 image at 100% stays 300x150.
                    var targetWidth = widthPercentage;
                    var targetScaleFactor = targetWidth / 100.0f;
                    var desiredWidth = paragraphWidth * targetScaleFactor;

                    // Maintain sourceImage aspect ratio
                    var aspectRatio = (float)sourceImage.Height / sourceImage.Width;
                    var desiredHeight = desiredWidth * aspectRatio;

                    // Append an image to the paragraph
                    var picture = paragraph.AppendPicture(sourceImage);
                    picture.Width = desiredWidth;
                    picture.Height = desiredHeight;

                    // The picture's horizontal alignment and the paragraph's alignment are both
                    // set from the same value.
                    AlignPicture(picture, alignments);
                    // Run Alignment
                    AlignParagraph(paragraph, alignments);
                }
            });
        }

        private void ExportTableElement(QWTableElement tableElement, IWParagraph paragraph)
        {
            new ExecutionTimer(_TimingLogger, nameof(ExportTableElement)).Using(logger =>
            {
                IWTable table;
                // A paragraph owned by a text body, such as a section body or a cell, gets the
                // table in that body; any other owner falls back to the section found by
                // searching.
                if (paragraph.Owner is WTextBody)
                    table = ((WTextBody)paragraph.Owner).AddTable();
                else
                    table = GetSectionFromParagraph(paragraph).AddTable();

                // With headers shown, 3 data rows produce 4 table rows, and rowStartIndex 1 shifts
                // the data into rows 1 to 3; both values come from the ShowHeaders flag.
                var maximumRows = tableElement.Settings.ShowHeaders ? tableElement.Rows.Count + 1 : tableElement.Rows.Count;
                var rowStartIndex = tableElement.Settings.ShowHeaders != false ? 1 : 0;

                // The column count always comes from the header row, even when headers are hidden,
                // so data rows are laid out on the header's columns.
                table.ResetCells(maximumRows, tableElement.HeaderRow.Cells.Count);

                #region HeaderRow

                if (tableElement.Settings.ShowHeaders)
                {
                    for (var cellIndex = 0; cellIndex < tableElement.HeaderRow.Cells.Count; cellIndex++)
                    {
                        var templateCell = tableElement.HeaderRow.Cells[cellIndex];
                        var currentCell = table.Rows[0].Cells[cellIndex];
                        // A header cell with no background color set defaults to light gray.
                        currentCell.CellFormat.BackColor = (templateCell.BackgroundColor.IsEmpty) ? Color.LightGray : templateCell.BackgroundColor.ToColor();

                        ExportDocumentElement(templateCell.TextValue, currentCell.AddParagraph());
                    }
                }

                #endregion



                #region DataBody
                for (var rowIndex = 0; rowIndex < tableElement.Rows.Count; rowIndex++)
                {

                    for (var cellIndex = 0; cellIndex < tableElement.Rows[rowIndex].Cells.Count; cellIndex++)
                    {
                        var templateCell = tableElement.Rows[rowIndex].Cells[cellIndex];
                        var currentCell = table.Rows[rowIndex + rowStartIndex].Cells[cellIndex];
                        // A data cell with no background color set keeps the back color the new
                        // cell already has.
                        currentCell.CellFormat.BackColor = (templateCell.BackgroundColor.IsEmpty) ? currentCell.CellFormat.BackColor : templateCell.BackgroundColor.ToColor();


                        // ImageValue takes precedence over TextValue; if both are null,
                        // ExportDocumentElement logs the element as unknown and leaves the cell
                        // paragraph empty.
                        IQWDocumentElement documentElement = (IQWDocumentElement)templateCell.ImageValue ?? templateCell.TextValue;

                        ExportDocumentElement(documentElement, currentCell.AddParagraph());
                    }

                }
                #endregion

                // ShowGridLines chooses between single borders and no borders for the whole table.
                table.TableFormat.Borders.BorderType = tableElement.Settings.ShowGridLines
                    ? BorderStyle.Single
                    : BorderStyle.None;

                
                // Column widths are computed from the table element and applied against the
                // section that holds the anchor paragraph.
                var ctColumnAllocator = new TableColumnSizeAllocator(tableElement);
                ctColumnAllocator.ApplyWidthsTable(table, GetSectionFromParagraph(paragraph));
            });
        }

        /// <summary>
        /// Searches the sections in order and compares by reference the direct children of each
        /// body and of each header and footer type; a paragraph nested deeper, for example in a
        /// table cell, is not found and the method returns null.
        /// </summary>
        public static IWSection GetSectionFromParagraph(IWParagraph paragraph)
        {
            foreach (IWSection section in paragraph.Document.Sections)
            {
                //Check body
                if (section.Body is not null)
                {
                    foreach (Entity bodyParagraph in section.Body.ChildEntities)
                    {
                        if (bodyParagraph == paragraph)
                            return section;
                    }
                }

                //Check headers/footers
                foreach (HeaderFooterType type in Enum.GetValues(typeof(HeaderFooterType)))
                {
                    HeaderFooter header = section.HeadersFooters[type];
                    if (header is null) continue;
                    foreach (Entity headerParagraphs in header.ChildEntities)
                    {
                        if (headerParagraphs == paragraph)
                            return section;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Alignment values other than Left, Center and Right leave the picture's alignment
        /// unchanged.
        /// </summary>
        private void AlignPicture(IWPicture picture, QWElementAlignments alignment)
        {
            switch (alignment)
            {
                case QWElementAlignments.Left:
                    picture.HorizontalAlignment = ShapeHorizontalAlignment.Left;
                    break;
                case QWElementAlignments.Center:
                    picture.HorizontalAlignment = ShapeHorizontalAlignment.Center;
                    break;
                case QWElementAlignments.Right:
                    picture.HorizontalAlignment = ShapeHorizontalAlignment.Right;
                    break;
            }
        }

        /// <summary>
        /// As with pictures, values other than Left, Center and Right leave the paragraph alignment
        /// unchanged.
        /// </summary>
        private void AlignParagraph(IWParagraph paragraph, QWElementAlignments alignment)
        {
            switch (alignment)
            {
                case QWElementAlignments.Left:
                    paragraph.ParagraphFormat.HorizontalAlignment = HorizontalAlignment.Left;
                    break;
                case QWElementAlignments.Center:
                    paragraph.ParagraphFormat.HorizontalAlignment = HorizontalAlignment.Center;
                    break;
                case QWElementAlignments.Right:
                    paragraph.ParagraphFormat.HorizontalAlignment = HorizontalAlignment.Right;
                    break;
            }
        }

        /// <summary>
        /// Release the document resources.
        /// </summary>
        public void Dispose()
        {
            // The finalizer is suppressed only after managed cleanup has finished.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Release the document resources.
        /// </summary>
        /// <param name="disposing">Dispose mananged objects.</param>
        protected virtual void Dispose(bool disposing)
        {
            // The _disposed flag makes repeated calls do nothing, so disposing twice does not
            // close the document again.
            if (!_disposed)
            {
                if (disposing)
                {
                    // The document is closed and released only on the disposing path; when called
                    // from the finalizer, the method only sets the flag.
                    if (_wordDocument is not null)
                    {
                        _wordDocument.Close();
                        _wordDocument.Dispose();
                        _wordDocument = null;
                    }
                }

                _disposed = true;
            }
        }

        /// <summary>
        /// QWDocumentWordProcessor finalizer.
        /// </summary>
        ~QWDocumentWordProcessor()
        {
            // Passes false so the finalizer does not touch _wordDocument, which may already have
            // been finalized itself.
            Dispose(false);
        }
    } 
}
