/*
 * Tests the document composer end to end in a temporary folder holding an application definition,
 * three data records and a logo image. Documents are published, renamed, duplicated and
 * unpublished through QWDocumentRepository, or bound to the application's data and exported. Word
 * output is read back with the Open XML SDK to check how the tokens were filled, and PDF output by
 * its header.
 */
using DocumentFormat.OpenXml.Packaging;
using PELTENOR.Shared;
using System.Drawing;
using Xunit;

namespace PELTENOR.DocComposer.Tests
{
    /// <summary>
    /// An application made in a temporary folder for the stand-ins: Date, Time and Temp, three records, and a
    /// document with tokens, a table and an image.
    /// </summary>
    public sealed class DocComposerTests : IDisposable
    {
        private readonly string _folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "qw006-" + Guid.NewGuid().ToString("N"))).FullName;
        private readonly string _qwt;

        public DocComposerTests()
        {
            // A process-wide variable, so code that reads it during the test finds the temp
            // folder.
            Environment.SetEnvironmentVariable("QW_CONFIG_DIR", _folder);
            _qwt = Path.Combine(_folder, "LINE.QWT6");
            // The two PROPERTY lines are what the V_PROPERTY tokens read: Unit gives degC and Line
            // gives A.
            File.WriteAllLines(_qwt, new[] { "[GENERAL]", "TITLE=Line 1", "[FILE]", "RECORDLEN=30",
                "[FIELD]", "NAME=Date", "TYPE=D", "[FIELD]", "NAME=Time", "TYPE=D", "[FIELD]", "NAME=Temp", "TYPE=N", "DECIMALS=1", "PROPERTY=Unit=degC", "PROPERTY=Line=A" });
            // Temp is 20.0, 22.0 and 27.0. So the last value and the maximum are 27.0, the average
            // is 69 / 3 = 23.0, and the last date is 2024-01-03.
            File.WriteAllLines(Path.ChangeExtension(_qwt, ".QWD6"), new[] { "2024-01-01 08:00:00\t2024-01-01\t08:00:00\t20.0\t",
                "2024-01-02 08:00:00\t2024-01-02\t08:00:00\t22.0\t", "2024-01-03 09:30:00\t2024-01-03\t09:30:00\t27.0\t" });
            // A blank 40×20 image that the footer refers to by the relative path "logo.png".
            using (var logo = new Bitmap(40, 20))
                logo.Save(Path.Combine(_folder, "logo.png"));
        }

        public void Dispose() => Directory.Delete(_folder, true);

        private QWDocument NewDocument(string text)
        {
            // The body holds the text element, then the table; the footer holds the image.
            var document = new QWDocument { Name = "Report", ApplicationFileName = _qwt, DocumentType = QWDocumentTypes.New };
            document.AddBodyElement(new QWTextElement { Name = "Intro", Text = text });
            var table = new QWTableElement { Name = "Stats" };
            table.HeaderRow.Cells.Add(new QWTableCell { ColumnIndex = 0, TextValue = new QWTextElement { Text = "Maximum" } });
            // A statistic token inside a table cell, so the table's text must come out as
            // "Maximum27.0".
            table.Rows.Add(new QWTableRow { Cells = { new QWTableCell { TextValue = new QWTextElement { Text = "<<STATISTIC[MAXVALUE],[Temp]>>" } } } });
            document.AddBodyElement(table);
            document.AddFooterElement(new QWImageElement { Name = "Logo", ImagePath = "logo.png" });
            return document;
        }

        private string Export(QWDocument document, string fileName)
        {
            var path = Path.Combine(_folder, fileName);
            // The factory is given the target path; the tests use .docx and .pdf.
            QWDocumentProcessorFactory.CreateDocumentProcessor(document, path)
                .BindToData(new QWApplicationData { FileName = _qwt }).ExportTo(path);
            return path;
        }

        [Fact]
        public void DocumentIsPublishedFoundRenamedDuplicatedAndUnpublished()
        {
            var repository = new QWDocumentRepository(_qwt);
            // The document is published and read back; elements must come back in the order they
            // were added.
            Assert.True(repository.PublishDocument(NewDocument("Last <<VALUE[Temp]>>")).Success);

            var found = repository.FindDocument("Report");
            Assert.Equal("Last <<VALUE[Temp]>>", Assert.IsType<QWTextElement>(found.BodyElements[0]).Text);
            Assert.Equal("<<STATISTIC[MAXVALUE],[Temp]>>", Assert.IsType<QWTableElement>(found.BodyElements[1]).Rows[0].Cells[0].TextValue.Text);
            Assert.Equal("logo.png", Assert.IsType<QWImageElement>(found.FooterElements[0]).ImagePath);

            Assert.True(repository.RenameDocument("Report", "Monthly").Success);
            // The old name is gone after the rename, so a second rename of it fails with this
            // message.
            Assert.Equal("Document 'Report' not found.", repository.RenameDocument("Report", "Weekly").Message);
            // The copy gets the name "Monthly (1)".
            Assert.True(repository.PublishDuplicateOfDocument("Monthly").Success);
            Assert.True(repository.DocumentExists("Monthly (1)"));
            Assert.True(repository.UnpublishDocument("Monthly").Success);
            Assert.False(repository.DocumentExists("Monthly"));
        }

        [Fact]
        public void DocumentFilledWithTheApplicationsDataIsWrittenAsWord()
        {
            var path = Export(NewDocument("<<SYSTEM[QWTITLE]>>: last <<VALUE[Temp]>>, average <<STATISTIC[AVERAGE],[Temp],[FORMAT T:N;DP:3]>> on <<SYSTEM[QWLASTDATE],[FORMAT T:D;F:dd.MM.yyyy;RS:en-US]>>"), "out.docx");

            using var word = WordprocessingDocument.Open(path, false);
            var body = word.MainDocumentPart.Document.Body;
            Assert.Equal("Line 1: last 27.0, average 23.000 on 03.01.2024", body.Elements<DocumentFormat.OpenXml.Wordprocessing.Paragraph>().First().InnerText);
            Assert.Equal("Maximum27.0", body.Elements<DocumentFormat.OpenXml.Wordprocessing.Table>().Single().InnerText);
            Assert.Single(word.MainDocumentPart.FooterParts.Single().ImageParts);
        }

        [Fact]
        public void DocumentIsWrittenAsPdf()
        {
            var path = Export(NewDocument("Average <<STATISTIC[AVERAGE],[Temp]>>"), "out.pdf");
            // A PDF file begins with the "%PDF" header.
            Assert.StartsWith("%PDF", File.ReadAllText(path));
        }

        [Fact]
        public void UnknownTokenIsEmptyAndMissingVariableGivesTheMissingValueText()
        {
            // The unknown SYSTEM token becomes empty; Pressure is not a variable, so its MV text
            // "n/a" is used.
            var path = Export(NewDocument("(<<SYSTEM[NOPE]>>) <<VALUE[Pressure],[FORMAT T:N;MV:n/a]>>"), "missing.docx");
            using var word = WordprocessingDocument.Open(path, false);
            Assert.Equal("() n/a", word.MainDocumentPart.Document.Body.Elements<DocumentFormat.OpenXml.Wordprocessing.Paragraph>().First().InnerText);
        }

        [Fact]
        public void PropertyLookupsOneTokenStatisticsAndFormatsWithBracketsAreBound()
        {
            // The missing-value text holds brackets and a comma and must survive being built into
            // a token. STATISTIC[AVERAGE] with no variable gives empty text.
            var format = DocumentFieldFormat.FromFormatString("T:N;MV:[none], see log");
            var path = Export(NewDocument(DocumentTokens.CreateStatisticToken("V_PROPERTY", "Temp", "Unit") + " " + DocumentTokens.CreateStatisticToken("V_PROPERTY", "Temp", "Line")
                + " (<<STATISTIC[AVERAGE]>>) " + DocumentTokens.CreateVariableValueToken("Pressure", format)), "tokens.docx");
            using var word = WordprocessingDocument.Open(path, false);
            Assert.Equal("degC A () [none], see log", word.MainDocumentPart.Document.Body.Elements<DocumentFormat.OpenXml.Wordprocessing.Paragraph>().First().InnerText);
        }
    }
}
