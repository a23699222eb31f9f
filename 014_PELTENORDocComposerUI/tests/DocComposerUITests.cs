/*
 * Drives the document composer's forms end to end against an application written into a temporary
 * folder: a template of three fields and a data file of three records. Each test publishes
 * documents through the repository or through the forms. A Script answers every dialog the forms
 * open, and its steps must match those forms in the order they appear; a form no step expects, or
 * one that never comes, fails the test. Hidden fields are read by name through reflection.
 */
using System.Reflection;
using System.Windows.Forms;
using PELTENOR.UI.WinForms.Features.DataEntry;
using Xunit;

namespace PELTENOR.DocComposer.UI.Tests
{
    /// <summary>
    /// An application made in a temporary folder for the stand-ins (Date, Time and Temp, three
    /// records); the forms are driven as the Report Documents tab and 023 open them, a script
    /// answering each dialog they show.
    /// </summary>
    public sealed class DocComposerUITests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so every test gets its own empty folder,
        /// which Dispose removes with everything in it.
        /// </summary>
        private readonly string _folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "qw014-" + Guid.NewGuid().ToString("N"))).FullName;
        private readonly string _qwt;

        public DocComposerUITests()
        {
            // The variable is process-wide, so every form the test opens reads its configuration
            // from this folder.
            Environment.SetEnvironmentVariable("QW_CONFIG_DIR", _folder);
            _qwt = Path.Combine(_folder, "LINE.QWT6");
            File.WriteAllLines(_qwt, new[] { "[GENERAL]", "TITLE=Line 1", "[FILE]", "RECORDLEN=30",
                "[FIELD]", "NAME=Date", "TYPE=D", "[FIELD]", "NAME=Time", "TYPE=D", "[FIELD]", "NAME=Temp", "TYPE=N", "DECIMALS=1" });
            // The data file shares the template's name with the extension .QWD6. Each
            // tab-separated line starts with a combined timestamp, followed by the field values.
            File.WriteAllLines(Path.ChangeExtension(_qwt, ".QWD6"), new[] { "2024-01-01 08:00:00\t2024-01-01\t08:00:00\t20.0\t",
                "2024-01-02 08:00:00\t2024-01-02\t08:00:00\t22.0\t", "2024-01-03 09:30:00\t2024-01-03\t09:30:00\t27.0\t" });
        }

        public void Dispose() => Directory.Delete(_folder, true);

        /// <summary>
        /// Finds a public or non-public instance field by exact name; a wrong name makes GetField
        /// return null, and the call then throws.
        /// </summary>
        private static T Get<T>(object owner, string field) =>
            (T)owner.GetType().GetField(field, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(owner);

        private static void Click(object owner, string button)
        {
            var control = Get<object>(owner, button);
            if (control is ToolStripItem item) item.PerformClick(); else ((Button)control).PerformClick();
        }

        private static string[] Listed(object owner, string list) => Get<ListView>(owner, list).Items.Cast<ListViewItem>().Select(i => i.Text).ToArray();

        private ApplicationDocumentsView NewView(out Form host)
        {
            var view = new ApplicationDocumentsView { Dock = DockStyle.Fill };
            host = new Form();
            host.Controls.Add(view);
            host.Show();
            view.ApplicationFileName = _qwt;
            return view;
        }

        /// <summary>
        /// Writes a document with one text element straight through the repository, without opening
        /// any form.
        /// </summary>
        private void Publish(string name)
        {
            var document = new QWDocument { Name = name, ApplicationFileName = _qwt };
            document.AddBodyElement(new QWTextElement { Name = "Intro", Text = "Hello" });
            Assert.True(new QWDocumentRepository(_qwt).PublishDocument(document).Success);
        }

        [Fact]
        public void DocumentsAreListedAndOneIsChosenToRun()
        {
            Publish("Monthly");
            var view = NewView(out var host);
            Assert.Equal(new[] { "Monthly" }, Listed(view, "ListDocuments"));
            host.Close();

            using var selector = new DocumentSelectorDialog(_qwt);
            // ShowDialog blocks while the script's timer presses OK; the chosen name is read after
            // ShowDialog returns.
            new Script().On<DocumentSelectorDialog>(d => Click(d, "ButtonOk")).Run(() => Assert.Equal(DialogResult.OK, selector.ShowDialog()));
            Assert.Equal("Monthly", selector.SelectedDocument);
        }

        [Fact]
        public void DocumentIsComposedWithTextValueAndTablePreviewedSavedAndListed()
        {
            var view = NewView(out var host);
            // Steps follow the order in which the forms open. New leads to the add dialog, the
            // properties dialog and then the composer. The composer's own step adds a text
            // element, whose dialog inserts a Temp value formatted with two decimals. It then adds
            // a table, previews, saves and closes. The composer step is listed before the dialogs
            // its clicks open because each act runs through BeginInvoke, and the timer keeps
            // answering inside those nested modal loops.
            new Script()
                .On<AddDocumentDialog>(d => Click(d, "BtnCreateDocument"))
                .On<DocumentPropertiesDialog>(d => { Get<TextBox>(d, "TextDocumentName").Text = "Report"; Click(d, "ButtonOk"); })
                .On<ComposerDialog>(c =>
                {
                    var library = Get<object>(c, "DocumentActionsControl");
                    Click(library, "BtnAddText");
                    Click(library, "BtnAddTable");
                    Click(c, "BtnPreview");
                    Click(c, "BtnSave");
                    c.Close();
                })
                .On<AddEditTextElementDialog>(t => { Click(t.ElementProperties, "BtnValue"); Click(t, "ButtonAddText"); })
                .On<AddValueDialog>(v =>
                {
                    // The third column of the variable list holds the field name.
                    Get<ListView>(v, "ListVariables").Items.Cast<ListViewItem>().Single(i => i.SubItems[2].Text == "Temp").Selected = true;
                    Click(v, "btnApplyFormat");
                    Click(v, "ButtonOk");
                })
                .On<FormattingNumericDialog>(f => { Get<NumericUpDown>(f, "nudDecimalPlaces").Value = 2; Click(f, "btnSave"); })
                .On<AddEditTableElementDialog>(t => Click(t, "ButtonAddText"))
                .On<PreviewDialog>(p => { Assert.Contains("(1 page)", Get<Control>(p, "Preview").Controls[0].Text); p.Close(); })
                .Run(() => Click(view, "ButtonNew"));

            Assert.Equal(new[] { "Report" }, Listed(view, "ListDocuments"));
            host.Close();
            var document = new QWDocumentRepository(_qwt).FindDocument("Report");
            // The chosen value becomes a token naming Temp with a numeric format in the saved text
            // element.
            Assert.StartsWith("<<VALUE[Temp],[FORMAT T:N;", Assert.IsType<QWTextElement>(document.BodyElements[0]).Text);
            Assert.Equal(3, Assert.IsType<QWTableElement>(document.BodyElements[1]).HeaderRow.Cells.Count);
        }

        [Fact]
        public void DocumentIsRenamedDuplicatedAndDeletedFromTheList()
        {
            Publish("Monthly");
            var view = NewView(out var host);
            var list = Get<ListView>(view, "ListDocuments");
            list.Items[0].Selected = true;
            new Script().On<InputBox>(b => { Get<TextBox>(b, "txtInput").Text = "Weekly"; Click(b, "btnAccept"); }).Run(() => Click(view, "ButtonRename"));
            list.Items.Cast<ListViewItem>().Single(i => i.Text == "Weekly").Selected = true;
            // An empty script means no form may open; the copy is named with " (1)" appended.
            new Script().Run(() => Click(view, "ButtonDuplicate"));
            Assert.Equal(new[] { "Weekly", "Weekly (1)" }, Listed(view, "ListDocuments").OrderBy(n => n));

            new Script().OnMessage("Delete Document", "Yes").Run(() => Click(view, "ButtonDelete"));
            Assert.Equal(new[] { "Weekly (1)" }, Listed(view, "ListDocuments"));
            host.Close();
        }

        [Fact]
        public void PropertiesWithoutANameAreRefused()
        {
            var properties = new DocumentProperties { ApplicationFileName = _qwt };
            using var dialog = new DocumentPropertiesDialog(properties);
            // The error box appears during the first step's OK click and is answered by the second
            // step before that click returns. The dialog is still visible afterwards, and closing
            // it yields Cancel.
            new Script()
                .On<DocumentPropertiesDialog>(d => { Click(d, "ButtonOk"); Assert.True(d.Visible); d.Close(); })
                .OnMessage("Document Errors", "OK")
                .Run(() => Assert.Equal(DialogResult.Cancel, dialog.ShowDialog()));
            Assert.Null(properties.DocumentName);
        }

        [Fact]
        public void AViewFilterValueFoundBySearchKeepsItsPlace()
        {
            // View 1 is named Hot; its filter file holds two WHERE rows on raw field 3, one above
            // 10 and one below 30.
            File.WriteAllLines(Path.Combine(_folder, "LINE.QVM6"), new[] { "[VIEWS]", "VIEW=1,Hot" });
            File.WriteAllLines(Path.Combine(_folder, "LINE.QVM6.V1"), new[] { "[FILTERING]", "WHERE=\"NONE\",\"\",\"3\",\">\",\"10\",\"\"",
                "WHERE=\"AND\",\"\",\"3\",\"<\",\"30\",\"\"", "[FIELD]", "NAME=Temp", "RAWFIELD=3" });
            // Sets ComposerDialog's static non-public DocumentProperties to view Hot before the
            // filter dialog is built.
            typeof(ComposerDialog).GetProperty("DocumentProperties", BindingFlags.Static | BindingFlags.NonPublic)
                .SetValue(null, new DocumentProperties { ApplicationFileName = _qwt, ViewName = "Hot" });
            using var dialog = new AddViewFilterValueDialog();
            dialog.Show();
            Get<TextBox>(dialog, "TextFilter").Text = "30";
            Get<ListView>(dialog, "ListViewFilters").Items.Cast<ListViewItem>().Single().Selected = true;
            // The position is expected to stay 3 once the search has narrowed the list to a single
            // item.
            Assert.Equal(3, dialog.FilterPosition);
        }

        [Fact]
        public void ExportCopiesAnImageIntoAFolderNewToTheTarget()
        {
            var document = new QWDocument { Name = "Pictured", ApplicationFileName = _qwt };
            document.AddBodyElement(new QWImageElement { Name = "Logo", ImagePath = Path.Combine("Images", "logo.png") });
            Assert.True(new QWDocumentRepository(_qwt).PublishDocument(document).Success);
            // The one-byte image is put at the relative path the element names, under the test
            // folder.
            File.WriteAllBytes(Path.Combine(Directory.CreateDirectory(Path.Combine(_folder, "Images")).FullName, "logo.png"), new byte[] { 1 });
            // The target application sits in its own folder with no Images subfolder, so the
            // export has to create one.
            var target = Path.Combine(Directory.CreateDirectory(Path.Combine(_folder, "Other")).FullName, "LINE.QWT6");
            File.Copy(_qwt, target);
            using var dialog = new ExportDocumentDialog(document);
            Get<ListView>(dialog, "ListExportLocations").Items.Add(new ListViewItem(new[] { "Line 1", target }));
            dialog.Show();
            new Script().OnMessage("Export Success", "OK").Run(() => Click(dialog, "ButtonExport"));
            Assert.True(File.Exists(Path.Combine(_folder, "Other", "Images", "logo.png")));
        }
    }
}
