/*
 * Runs the WinForms dialogs and the audit-log viewer end to end against a temporary shared folder.
 * SharedFolder is a class fixture: once for the whole class, it points the machine's QW6SHARED.IQW
 * at a temp folder and seeds a user and audit rows there. Each test instance writes its own
 * application definition (.QWT) and data file (.QWD) into that folder. Drive runs a modal dialog
 * and queues steps on a WinForms timer, so the steps execute inside the dialog's own message loop.
 * DataEntry opens a repository on one record and shows the entry dialog on it, and Stored reads
 * the value back through a separate read-only connection.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Lorvilor.QualityWindow.Security;
using Lorvilor.QualityWindow.SecurityDomain;
using Lorvilor.QualityWindow.SecurityModels;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Data;
using PELTENOR.Data.AuditLogModels;
using PELTENOR.LegacyCOM.Interop.QWAccess60;
using PELTENOR.LegacyCOM.Interop.QWRep60;
using PELTENOR.Shared;
using PELTENOR.UI.WinForms.Features.Applications.Dialogs;
using PELTENOR.UI.WinForms.Features.AuditLogs;
using PELTENOR.UI.WinForms.Controls;
using PELTENOR.UI.WinForms.Features.DataEntry;
using Syncfusion.Data;
using Syncfusion.WinForms.DataGrid;
using Syncfusion.WinForms.DataPager;
using Xunit;

// The tests share the machine's QW6SHARED.IQW: one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PELTENOR.UI.WinForms.Tests
{
    /// <summary>
    /// A temp folder as SHAREDPATH and DATAPATH in the machine's QW6SHARED.IQW (put back afterwards), with the
    /// user "ann" (no override right), the override of protected fields allowed, and 25 changes of ann and 3 of
    /// bob in the audit log.
    /// </summary>
    public sealed class SharedFolder : IDisposable
    {
        /// <summary>
        /// The file lives under CommonApplicationData, so every process on the machine reads it;
        /// that is why the constructor saves it and Dispose puts it back.
        /// </summary>
        private static readonly string IqwPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Lorvilor", "QW6", "QW6SHARED.IQW");
        private readonly string _saved;
        public readonly string Dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "qwui" + Guid.NewGuid().ToString("N"))).FullName;

        public SharedFolder()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(IqwPath));
            // Null means no file existed before, and Dispose then deletes the file instead of
            // rewriting it.
            _saved = File.Exists(IqwPath) ? File.ReadAllText(IqwPath) : null;
            // The IQW is written first, so the security and audit-log services below are only
            // created after it names Dir.
            File.WriteAllText(IqwPath, $"[SYSTEM]\nSHAREDPATH={Dir}\nDATAPATH={Dir}\nRULESFILE={Path.Combine(Dir, "QWRULES.IQW")}\n");
            // An empty rules file, so the RULESFILE entry names a file that exists.
            File.WriteAllText(Path.Combine(Dir, "QWRULES.IQW"), "");
            using (var svc = new SecurityDataService())
            {
                // The hash uses the same salt that is stored with the user, so the login step of
                // ProtectedValueStaysProtectedForAUserWithoutTheOverrideRight can sign in as ann
                // with "secret".
                var salt = svc.GetPasswordSalt();
                svc.InsertUser(new UserModel { UserName = "ann", PasswordSalt = salt, Password = svc.GetPasswordHash("secret", salt), Roles = SecurityRoleFlags.User });
            }
            // Turned on here so the protected-field test shows that ann, who only has the User
            // role, is still refused.
            new SecurityProvider().AllowAdminOverrideProtectedFields = true;
            using var db = QWDbContextFactory.CreateAuditLog(SharedConfigOptions.Create().Connections);
            // This adds 28 rows. For i from 0 to 24 the target is ann (25 rows) and for 25 to 27
            // it is bob (3 rows). OccurredAtUtc is one hour apart per row, so F27 is the newest
            // row and F00 the oldest.
            for (var i = 0; i < 28; i++)
                db.UserAuditLogs.Add(new UserAuditLog
                {
                    OccurredAtUtc = new DateTime(2024, 1, 1).AddHours(i), CreatedAtUtc = DateTime.UtcNow, ChangeId = Guid.NewGuid(), ChangeType = "update",
                    TargetUserName = i < 25 ? "ann" : "bob", FieldName = $"F{i:00}", ActorUserName = "admin", MachineName = "pc", Source = "test"
                });
            db.SaveChanges();
        }

        public void Dispose()
        {
            // Restores the earlier content, or removes the file if there was none.
            if (_saved == null) File.Delete(IqwPath); else File.WriteAllText(IqwPath, _saved);
            // Recursive, so the .QWT, .QWD and export files the tests wrote go too.
            Directory.Delete(Dir, true);
        }
    }

    /// <summary>A column's filter as the grid's filter pop-up leaves it in View.FilterPredicates.</summary>
    public sealed class ColumnFilter : IFilterDefinition
    {
        /// <summary>
        /// Must equal the grid column's mapping name, "TargetUserName" in the audit-log test.
        /// </summary>
        public string MappingName { get; set; }
        public List<FilterPredicate> FilterPredicates { get; set; }
    }

    /// <summary>
    /// xUnit shares one SharedFolder across these tests but creates a new WinFormsTests for each
    /// test, so every test starts from a freshly written application file.
    /// </summary>
    public class WinFormsTests : IClassFixture<SharedFolder>
    {
        private readonly SharedFolder _shared;
        private readonly string _qwt;
        /// <summary>
        /// Set by a test before calling DataEntry, which runs it on the repository after Initialize
        /// and before the record is positioned; it is null unless a test sets it.
        /// </summary>
        private Action<QWRepositoryWrapper> _open;

        /// <summary>
        /// An application for data entry: Date, Time, Temp (0..50, 1 decimal, USL 40, UCL 30, TGT 20, LCL 10) and
        /// Note (text, protected); record 2 holds Temp 31.0, record 3 Temp 60.0.
        /// </summary>
        public WinFormsTests(SharedFolder shared)
        {
            _shared = shared;
            // The random 8-character name keeps the tests' application files apart inside the
            // shared Dir.
            _qwt = Path.Combine(shared.Dir, Guid.NewGuid().ToString("N").Substring(0, 8) + ".QWT");
            // Field order gives the variable numbers used below: Date is 1, Time 2, Temp 3 and
            // Note 4. For example, Stored(3, 3) reads Temp of record 3.
            File.WriteAllLines(_qwt, new[] { "[GENERAL]", "TITLE=Line 1", "[FILE]", "RECORDLEN=40",
                "[FIELD]", "NAME=Date", "TYPE=D", "FORMAT=yyyy-MM-dd", "LENGTH=10", "[FIELD]", "NAME=Time", "TYPE=D", "FORMAT=HH:mm:ss", "LENGTH=8",
                "[FIELD]", "NAME=Temp", "TYPE=N", "DECIMALS=1", "MIN=0", "MAX=50", "USL=F40", "UCL=F30", "TGT=F20", "LCL=F10", "LENGTH=5",
                "[FIELD]", "NAME=Note", "TYPE=T", "LENGTH=20", "REQUIRED=P" });
            // Each line is a tab-separated timestamp followed by the four fields. Record 3's Temp
            // of 60.0 is above MAX 50, which the numeric test relies on.
            File.WriteAllLines(Path.ChangeExtension(_qwt, ".QWD"), new[] { "2024-01-01 08:00:00\t2024-01-01\t08:00:00\t20.0\ta",
                "2024-01-01 09:00:00\t2024-01-01\t09:00:00\t31.0\tb", "2024-01-01 10:00:00\t2024-01-01\t10:00:00\t60.0\tc" });
        }

        /// <summary>
        /// The last open form is taken as the newest dialog or message box, which depends on
        /// Application.OpenForms keeping the order in which forms opened.
        /// </summary>
        private static Form Top => Application.OpenForms.Cast<Form>().Last();

        /// <summary>
        /// Searches all nested controls; Single throws if the name matches no control or more than
        /// one.
        /// </summary>
        private static T Find<T>(Control parent, string name) where T : Control => (T)parent.Controls.Find(name, true).Single();

        /// <summary>
        /// Depth-first, with each control listed before its children.
        /// </summary>
        private static IEnumerable<Control> Descendants(Control parent) => parent.Controls.Cast<Control>().SelectMany(c => Descendants(c).Prepend(c));

        /// <summary>
        /// About 200 ms of DoEvents (20 rounds with a 10 ms sleep), so that grid reloads and posted
        /// messages are handled before a test asserts.
        /// </summary>
        private static void Pump()
        {
            for (var i = 0; i < 20; i++) { Application.DoEvents(); System.Threading.Thread.Sleep(10); }
        }

        /// <summary>
        /// Calls show (which opens a modal dialog) and runs the steps one per timer tick while it and the message
        /// boxes it opens are up, each after its tick returns (a step may open a message box); after a failing or
        /// the last step, the dialogs still open are closed.
        /// </summary>
        private static void Drive(Action show, params Action[] steps)
        {
            // Steps run in the order given, one per tick.
            var queue = new Queue<Action>(steps);
            Exception failure = null;
            using var timer = new System.Windows.Forms.Timer { Interval = 300 };
            timer.Tick += (s, e) =>
            {
                // With no steps left, every modal form is closed, newest first, which lets the
                // pending ShowDialog in Drive return.
                if (queue.Count == 0)
                {
                    timer.Stop();
                    // ToList takes a copy first, because closing forms changes
                    // Application.OpenForms during the loop.
                    foreach (var form in Application.OpenForms.Cast<Form>().Reverse().Where(f => f.Modal).ToList()) form.Close();
                    return;
                }
                var step = queue.Dequeue();
                // BeginInvoke lets the Tick handler return before the step runs. If a step opens a
                // message box, it blocks in that box's modal loop while the timer keeps ticking,
                // so the next step can close the box.
                Top.BeginInvoke(new Action(() =>
                {
                    // The first exception is kept and the remaining steps are dropped; the next
                    // tick then finds an empty queue and closes the dialogs.
                    try { step(); }
                    catch (Exception ex) { failure ??= ex; queue.Clear(); }
                    // The next step comes a full interval after this one returns, however long it took.
                    timer.Stop(); timer.Start();
                }));
            };
            timer.Start();
            // Blocks until the dialog closes; all the steps run inside its loop.
            show();
            // Rethrown only after the dialog has closed, with the failing step's exception as the
            // inner exception.
            if (failure != null) throw new Exception("A step failed", failure);
        }

        /// <summary>Opens the data-entry dialog on a record as 023's QWSingleVariableDataEntryDialog does.</summary>
        private SingleVariableDataEntryDialog DataEntry(int record, int variable, params Action<SingleVariableDataEntryDialog>[] steps)
        {
            // The repository is disposed when DataEntry returns, after the dialog has already
            // closed.
            using var repository = new QWRepositoryWrapper();
            repository.Initialize(_qwt);
            // Lets a test such as the average test load a view before the record is positioned.
            _open?.Invoke(repository);
            // Record numbers in these tests run from 1 to 3, matching the .QWD lines.
            repository.GetRecordAtPosition(record);
            var dialog = new SingleVariableDataEntryDialog(new SingleVariableDataEntryDialogConfig { RepositoryWrapper = repository, VariableIndex = variable });
            Drive(() => dialog.ShowDialog(), steps.Select(step => (Action)(() => step(dialog))).ToArray());
            // The returned dialog is already closed; tests read its DialogResult and Result.
            return dialog;
        }

        private string Stored(int record, int variable)
        {
            // A separate read-only connection shows what reached the file, not what the repository
            // holds.
            using var connection = new ConnectionWrapper();
            connection.OpenFileReadOnly(_qwt);
            connection.SetRecordPointer(record);
            return connection.GetValue(variable);
        }

        private static AuditLogsViewer OpenAuditLogs(AuditLogTypeFilter filter)
        {
            AuditLogsViewer viewer = null;
            // The viewer is created inside the lambda and captured, so the test can reach it after
            // the form is shown.
            WinFormExtensions.ShowFormSafe(null, () => viewer = new AuditLogsViewer(null, filter));
            Pump();
            return viewer;
        }

        /// <summary>
        /// The DataSource is read as the rows the grid currently holds, which is one page; the
        /// first assertion below sees 20 of the 28 rows.
        /// </summary>
        private static List<UserChangeAuditLogView> Rows(AuditLogsViewer viewer) =>
            ((IEnumerable)Find<SfDataGrid>(viewer, "DataGrid").DataSource).Cast<UserChangeAuditLogView>().ToList();

        [Fact]
        public void AuditLogsFromTheSecurityEditorAreFilteredSortedAndPaged()
        {
            using var viewer = OpenAuditLogs(AuditLogTypeFilter.Security);
            var grid = Find<SfDataGrid>(viewer, "DataGrid");
            // F27 has the latest OccurredAtUtc, so it comes first when the viewer opens.
            Assert.Equal("F27", Rows(viewer).First().FieldName);
            Assert.Equal(20, Rows(viewer).Count);

            // After filtering on ann (25 rows) and sorting by FieldName ascending, page one holds
            // F00 to F19 and the label reads "Showing 20 of 25 records".
            grid.View.FilterPredicates.Add(new ColumnFilter { MappingName = "TargetUserName", FilterPredicates = [new FilterPredicate { FilterType = FilterType.Equals, FilterValue = "ann" }] });
            grid.SortColumnDescriptions.Clear();
            grid.SortColumnDescriptions.Add(new SortColumnDescription { ColumnName = "FieldName", SortDirection = ListSortDirection.Ascending });
            Pump();
            Assert.Equal(Enumerable.Range(0, 20).Select(i => $"F{i:00}"), Rows(viewer).Select(r => r.FieldName));
            Assert.Equal("Showing 20 of 25 records", Find<Label>(viewer, "LabelRecordCount").Text);

            // Index 1 is the second page, which holds the remaining 5 of ann's 25 rows, F20 to
            // F24.
            Find<SfDataPager>(viewer, "DataPager").SelectedPageIndex = 1;
            Pump();
            Assert.Equal(new[] { "F20", "F21", "F22", "F23", "F24" }, Rows(viewer).Select(r => r.FieldName));
        }

        [Fact]
        public void AllAuditLogRowsAreExportedToCsv()
        {
            using var viewer = OpenAuditLogs(AuditLogTypeFilter.All);
            // Changes the selected page size before exporting. The CSV must still hold the header
            // and all 28 rows, which makes 29 lines.
            Find<ComboBox>(viewer, "PagerSizeCombo").SelectedIndex = 3;
            Pump();
            var csv = Path.Combine(_shared.Dir, "logs.csv");
            // ExportButtonMenu is not public, so it is read through reflection.
            var menu = (ContextMenuStrip)viewer.GetType().GetField("ExportButtonMenu", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(viewer);
            // Step one fills the save dialog's file box (the combo whose text ends in .csv) and
            // accepts it. Step two checks the "Export Audit Logs" box and closes it.
            Drive(() => menu.Items["ExportToCSVMenuItem"].PerformClick(),
                () => { Descendants(Top).OfType<ComboBox>().First(c => c.Text.EndsWith(".csv")).Text = csv; ((Button)Top.AcceptButton).PerformClick(); },
                () => { Assert.Equal("Export Audit Logs", Top.Text); Top.Close(); });
            var lines = File.ReadAllLines(csv);
            Assert.Equal(29, lines.Length);
            Assert.Contains("Field Name", lines[0]);
            Assert.Contains(lines, l => l.Contains("F27") && l.Contains("bob"));
        }

        [Fact]
        public void NewApplicationNeedsATitleAndGivesTheApplicationFile()
        {
            using var dialog = new AddApplicationDialog();
            var captions = new List<string>();
            Drive(() => dialog.ShowDialog(),
                () => Find<Button>(dialog, "BtnOk").PerformClick(),
                () => { captions.Add(Top.Text); Top.Close(); },
                () => { Find<TextBox>(dialog, "TextTitle").Text = " Line 2 "; Find<Button>(dialog, "BtnOk").PerformClick(); });
            Assert.Equal(new[] { "Validation Failed" }, captions);
            Assert.Equal(DialogResult.OK, dialog.DialogResult);
            Assert.Equal(("Line 2", Path.Combine(_shared.Dir, "Line 2.QWT")), (dialog.ApplicationTitle, dialog.ApplicationFileName));
        }

        [Fact]
        public void NumericEntryShowsItsLimitZoneRefusesAValueOutOfRangeAndSavesAGoodOne()
        {
            var captions = new List<string>();
            // Record 3's Temp of 60.0 is above MAX 50, so Save is refused with "Validation Error"
            // and the stored value stays "60.0".
            DataEntry(3, 3,
                d => Find<Button>(d, "BtnSave").PerformClick(),
                d => { captions.Add(Top.Text); Top.Close(); });
            Assert.Equal(new[] { "Validation Error" }, captions);
            Assert.Equal("60.0", Stored(3, 3));

            // Record 2's Temp of 31.0 lies between UCL 30 and USL 40, so the UCL picture shows.
            // After entering 25.5 (between TGT 20 and UCL 30) the TGT picture shows, and the value
            // is saved with one decimal.
            var saved = DataEntry(2, 3, d =>
            {
                Assert.Equal("Fixed 30.00", Find<Label>(d, "lblUCLValue").Text);
                Assert.True(Find<PictureBox>(d, "pbUCL").Visible);
                Find<SmartNumericUpDown>(d, "inputNumeric").Value = 25.5m;
                Assert.True(Find<PictureBox>(d, "pbTGT").Visible);
                Find<Button>(d, "BtnSave").PerformClick();
            });
            Assert.Equal((DialogResult.OK, "25.5"), (saved.DialogResult, saved.Result.VariableValue));
            Assert.Equal("25.5", Stored(2, 3));
        }

        [Fact]
        public void AverageShownByAViewSavesItsAverageAndRangeUnderTheirApplicationVariables()
        {
            // Temp (3 readings) and its range Spread, which the view shows as its variables 1 and 2.
            File.WriteAllLines(_qwt, new[] { "[GENERAL]", "TITLE=Line 1", "[FILE]", "RECORDLEN=28",
                "[FIELD]", "NAME=Date", "TYPE=D", "FORMAT=yyyy-MM-dd", "LENGTH=10", "[FIELD]", "NAME=Time", "TYPE=D", "FORMAT=HH:mm:ss", "LENGTH=8",
                "[FIELD]", "NAME=Temp", "TYPE=A", "#AVG=3", "DECIMALS=1", "MIN=0", "MAX=50", "LENGTH=5",
                "[FIELD]", "NAME=Spread", "TYPE=R", "RANGE=3", "DECIMALS=1", "LENGTH=5" });
            File.WriteAllLines(Path.ChangeExtension(_qwt, ".QWD"), new[] { "2024-01-01 08:00:00\t2024-01-01\t08:00:00\t20.0\t1.0" });
            // One view named Temp; its .V1 file maps view fields 1 and 2 to raw fields 3 (Temp)
            // and 4 (Spread).
            File.WriteAllLines(Path.ChangeExtension(_qwt, ".QVM"), new[] { "[VIEWS]", "VIEW=1,Temp" });
            File.WriteAllLines(Path.ChangeExtension(_qwt, ".V1"), new[] { "[FIELD]", "RAWFIELD=3", "[FIELD]", "RAWFIELD=4" });
            // With the view loaded, DataEntry's variable 1 means view variable 1, which is Temp.
            _open = r => r.LoadView("Temp");

            DataEntry(1, 1, d =>
            {
                // With readings 2.1, 2.5 and 2.3, Temp stores the average 6.9 / 3 = 2.3 and Spread
                // the range 2.5 − 2.1 = 0.4. Time (variable 2) keeps "08:00:00".
                var readings = Find<FlowLayoutPanel>(d, "flowPanelNumericInput").Controls.Cast<NumericUpDown>().ToList();
                (readings[0].Value, readings[1].Value, readings[2].Value) = (2.1m, 2.5m, 2.3m);
                Find<Button>(d, "BtnSave").PerformClick();
            });
            Assert.Equal(("08:00:00", "2.3", "0.4"), (Stored(1, 2), Stored(1, 3), Stored(1, 4)));
        }

        [Fact]
        public void FileNameEntryKeepsItsValueWhenThePickedPathIsTooLong()
        {
            // LENGTH is set to fits.Length, so the "ab.txt" path is one character longer than the
            // field allows.
            string fits = Path.Combine(_shared.Dir, "a.txt"), tooLong = Path.Combine(_shared.Dir, "ab.txt");
            File.WriteAllText(fits, ""); File.WriteAllText(tooLong, "");
            File.WriteAllLines(_qwt, new[] { "[GENERAL]", "TITLE=Line 1", "[FILE]", "[FIELD]", "NAME=Date", "TYPE=D", "LENGTH=10", "[FIELD]", "NAME=Time", "TYPE=D", "LENGTH=8",
                "[FIELD]", "NAME=Doc", "TYPE=T", "UNITS=FILENAME[txt]", $"LENGTH={fits.Length}" });
            File.WriteAllLines(Path.ChangeExtension(_qwt, ".QWD"), new[] { "2024-01-01 08:00:00\t2024-01-01\t08:00:00\t" });

            Action<SingleVariableDataEntryDialog> click = d => Find<Button>(d, "BtnFileChooser").PerformClick();
            // Writes the path into the file dialog's editable combo box and accepts the dialog.
            Action<SingleVariableDataEntryDialog> pick(string path) => d => { Descendants(Top).OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = path; ((Button)Top.AcceptButton).PerformClick(); };
            // Picks the path that fits, then the one that is too long; the text box must still
            // show the first path, and that path is saved.
            DataEntry(1, 3, click, pick(fits), click, pick(tooLong),
                d => { Assert.Equal(fits, Find<TextBox>(d, "inputTextFileName").Text); Find<Button>(d, "BtnSave").PerformClick(); });
            Assert.Equal(fits, Stored(1, 3));
        }

        [Fact]
        public void DateEntryRefusesAnInvalidDateAndSavesAValidOne()
        {
            var captions = new List<string>();
            // Month 13 is invalid, so the first Save raises "Validation Error". The second date is
            // then saved as entered.
            var dialog = DataEntry(2, 1,
                d => { Find<MaskedTextBox>(d, "inputMaskedText").Text = "2024-13-45"; Find<Button>(d, "BtnSave").PerformClick(); },
                d => { captions.Add(Top.Text); Top.Close(); },
                d => { Find<MaskedTextBox>(d, "inputMaskedText").Text = "2024-02-03"; Find<Button>(d, "BtnSave").PerformClick(); });
            Assert.Equal(new[] { "Validation Error" }, captions);
            Assert.Equal("2024-02-03", dialog.Result.VariableValue);
            Assert.Equal("2024-02-03", Stored(2, 1));
        }

        [Fact]
        public void TimeEntrySavesTheNowButtonsTimeUnderACultureWithADotTimeSeparator()
        {
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            // fi-FI uses "." as its time separator, yet the stored time must still use colons.
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("fi-FI");
            try
            {
                // Per the test name, BtnFormat1 is the Now button.
                var dialog = DataEntry(2, 2, d => { Find<Button>(d, "BtnFormat1").PerformClick(); Find<Button>(d, "BtnSave").PerformClick(); });
                Assert.Equal(DialogResult.OK, dialog.DialogResult);
                Assert.Matches(@"^\d\d:\d\d:\d\d$", Stored(2, 2));
            }
            finally { System.Threading.Thread.CurrentThread.CurrentCulture = culture; }
        }

        [Fact]
        public void ProtectedValueStaysProtectedForAUserWithoutTheOverrideRight()
        {
            var captions = new List<string>();
            // The override button opens AuthDialog, where ann signs in. Because ann lacks the
            // right, an "Override Protection" box appears and is closed. Save then stays hidden
            // and Note (variable 4, REQUIRED=P) stays disabled.
            DataEntry(1, 4,
                d => Find<Button>(d, "BtnOverrideProtected").PerformClick(),
                d => { var login = Application.OpenForms["AuthDialog"]; login.Controls["UserNameTextBox"].Text = "ann"; login.Controls["PasswordTextBox"].Text = "secret"; login.AcceptButton.PerformClick(); },
                d => { captions.Add(Top.Text); Top.Close(); },
                d => { Assert.False(Find<Panel>(d, "panelButtonSave").Visible); Assert.False(Find<TextBox>(d, "inputText").Enabled); });
            Assert.Equal(new[] { "Override Protection" }, captions);
        }
    }
}
