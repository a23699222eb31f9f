/*
 * Exercises the legacy data wrappers and file parsers on an application written into a temporary
 * folder that QW_CONFIG_DIR points at. The fixture holds a rules file, a template of five fields
 * with a calculated Sum, four records and a view that filters on Flow. The tests edit and reread a
 * record, read view statistics and rule violations, parse well-formed and malformed files, derive
 * related file paths and read popup records.
 */
using PELTENOR.LegacyCOM.Interop.Popups;
using PELTENOR.LegacyCOM.Interop.QWAccess60;
using PELTENOR.LegacyCOM.Interop.QWRep60;
using Xunit;

// The test classes set QW_CONFIG_DIR (the stand-ins' configuration folder) for the process: one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PELTENOR.LegacyCOM.Interop.Tests
{
    /// <summary>
    /// An application made in a temporary folder: date, time, Temp (UCL 30, rules HIGH and TREND), Flow and
    /// Sum = V3+V4; four records; view "Hot" keeps the records with Flow > 10.
    /// </summary>
    public sealed class LegacyDataTests : IDisposable
    {
        /// <summary>
        /// Only a path is set here; the constructor creates the folder when it creates the QW6
        /// subfolder beneath it.
        /// </summary>
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "qw018-" + Guid.NewGuid().ToString("N"));
        private readonly string _qwt;

        public LegacyDataTests()
        {
            Directory.CreateDirectory(Path.Combine(_folder, "QW6"));
            Environment.SetEnvironmentVariable("QW_CONFIG_DIR", _folder);
            // The shared configuration names the rules file written on the next line.
            Write("QW6/QW6SHARED.IQW", "[SYSTEM]", $"RULESFILE={Path.Combine(_folder, "QWRULES.IQW")}");
            Write("QWRULES.IQW", "[RULE]", "CODE=HIGH", "MIN=1", "MAX=1", "COND=>", "ZONE=UCL", "[RULE]", "CODE=TREND", "MIN=3", "MAX=3", "COND=>", "ZONE=PREV");
            _qwt = Write("LINE.QWT", "[GENERAL]", "TITLE=Line 1", "[FILE]", "RECORDLEN=40", "[RULES]", "RULE=HIGH", "RULE=TREND",
                "[FIELD]", "NAME=Date", "TYPE=D", "[FIELD]", "NAME=Time", "TYPE=D", "[FIELD]", "NAME=Temp", "TYPE=N", "DECIMALS=1", "UCL=F30", "RULES=AB",
                "[FIELD]", "NAME=Flow", "TYPE=N", "[FIELD]", "NAME=Sum", "TYPE=C", "DECIMALS=1", "CALC=V3+V4");
            Write("LINE.QWD", "2024-01-01 08:00:00\t2024-01-01\t08:00:00\t20.0\t12\t", "2024-01-01 09:00:00\t2024-01-01\t09:00:00\t22.0\t8\t",
                "2024-01-01 10:00:00\t2024-01-01\t10:00:00\t24.0\t15\t", "2024-01-01 11:00:00\t2024-01-01\t11:00:00\t31.0\t11\t");
            Write("LINE.QVM", "[VIEWS]", "DEFAULT=1", "VIEW=1,Hot");
            Write("LINE.V1", "[FILTERING]", "WHERE=\"NONE\",\"\",\"4\",\">\",\"10\",\"\"",
                "[FIELD]", "NAME=Date", "RAWFIELD=1", "[FIELD]", "NAME=Time", "RAWFIELD=2", "[FIELD]", "NAME=Temp", "RAWFIELD=3");
        }

        public void Dispose() => Directory.Delete(_folder, true);

        private string Write(string name, params string[] lines)
        {
            var path = Path.Combine(_folder, name);
            File.WriteAllLines(path, lines);
            return path;
        }

        [Fact]
        public void SavedEditIsRecalculatedLoggedAndReadBack()
        {
            using (var connection = new ConnectionWrapper())
            {
                connection.OpenFileForUpdate(_qwt);
                Assert.True(connection.SetRecordPointer(2));
                var original = connection.GetValues();
                connection.SetValue(3, "23.5");
                Assert.Equal(1, connection.SaveChanges(new QWTransactionInformation { UserName = "jdoe", ViewName = "Hot", ViewNo = 1 }, original));
            }

            using var reread = new ConnectionWrapper();
            reread.OpenFileReadOnly(_qwt);
            Assert.True(reread.SetRecordPointer(2));
            Assert.Equal("23.5", reread.GetValue(3));
            // Sum is V3+V4, so setting record 2's Temp to 23.5 recalculates Sum to 23.5 + 8 =
            // 31.5.
            Assert.Equal("31.5", reread.GetValue(5));
            // Only four records exist, so pointer 5 is refused.
            Assert.False(reread.SetRecordPointer(5));
            // The audit file beside the template records an edit of record 2, together with the
            // user and the view.
            Assert.Contains("\tE\t2\tjdoe|View:Hot.V1\t", File.ReadAllText(Path.ChangeExtension(_qwt, ".QWA")));
        }

        [Fact]
        public void ViewFilterStatisticsAndRuleViolation()
        {
            using var repository = new QWRepositoryWrapper();
            repository.Initialize(_qwt);
            // View names match regardless of case.
            Assert.True(repository.ViewExists("hot"));
            repository.LoadView("Hot");
            repository.Refresh();

            // Hot keeps the records with Flow above 10: records 1, 3 and 4 (Flow 12, 15 and 11).
            // Record 2, with Flow 8, drops out.
            Assert.Equal(3, repository.RecordCount);
            repository.GetRecordAtPosition(2);
            // Position 2 in the view maps to application record 3, because record 2 is filtered
            // out.
            Assert.Equal(3, repository.CurrentApplicationRecordPosition);
            // Temp in the view is 20, 24 and 31, so the mean is 75 / 3 = 25. The squared
            // deviations 25 + 1 + 36 = 62, divided by n − 1 = 2, give a variance of 31.
            Assert.Equal(25.0, repository.GetNumericStatisticValue(3, (int)StatisticTypes.AVERAGE).Value, 6);
            Assert.Equal(Math.Sqrt(31), repository.GetNumericStatisticValue(3, (int)StatisticTypes.SIGMA).Value, 6);
            Assert.Null(repository.GetNumericStatisticValue(3, (int)StatisticTypes.CALCUSL));

            var violation = Assert.Single(repository.GetCalculatedRuleViolations());
            // Only Temp 31 in record 4 is above the UCL of 30, giving one HIGH violation on
            // variable 3.
            Assert.Equal(("HIGH", 3, new DateTime(2024, 1, 1, 11, 0, 0)), (violation.RuleName, violation.VariableNo, violation.LogSheetRecordKey.Value));
            Assert.Empty(repository.GetCalculatedRuleViolations(2));
        }

        [Fact]
        public void ParsersReadTheApplicationFiles()
        {
            var application = QWTFileInfo.Load(_qwt);
            Assert.Equal(("Line 1", 40, 1, "Hot"), (application.Title, application.RecordLen, application.DefaultView, application.Views.Single().Name));
            // Index 3 is Temp, whose RULES=AB is expected to yield the two rules listed under
            // [RULES], in that order.
            Assert.Equal(new[] { "HIGH", "TREND" }, application.Sections.GetRulesForAllFields()[3]);
            // Rule codes match regardless of case.
            Assert.True(QWRulesFileInfo.Load(Path.Combine(_folder, "QWRULES.IQW")).TryGetRule("trend", out var rule));
            Assert.Equal((3, 3, ">", "PREV"), (rule.Min, rule.Max, rule.Cond, rule.Zone));
        }

        [Fact]
        public void MalformedFilesKeepOnlyWhatIsValid()
        {
            // A line before any section and a section without CODE are dropped, and an unreadable
            // MIN becomes 0. A second rule with code A leaves the first one, with MAX 4, in place.
            var rules = QWRulesFileInfo.Load(Write("BAD.IQW", "CODE=ORPHAN", "[RULE]", "MIN=2", "[RULE]", "CODE=A", "MIN=x", "MAX=4", "[RULE]", "CODE=A", "MAX=9"));
            Assert.Equal(new[] { "A" }, rules.GetRuleNames());
            Assert.Equal((0, 4), (rules.Rules["A"].Min, rules.Rules["A"].Max));
            // DEFAULT=z gives 0. Non-numeric ids, empty ids and a view without a name are dropped,
            // and a name keeps any commas after the first one.
            var views = QWViewsConfigurationFileParser.Parse(Write("BAD.QVM", "[VIEWS]", "DEFAULT=z", "VIEW=x,Bad", "VIEW=,NoId", "VIEW=3,Good, too", "VIEW=2"), out int defaultView);
            Assert.Equal((0, "Good, too", 3), (defaultView, views.Single().Name, views.Single().Id));
            Assert.Null(QWTFileInfo.Load(Path.Combine(_folder, "MISSING.QWT")).Title);
        }

        [Fact]
        public void RelatedPathsOfAViewTemplateKeepItsVariant()
        {
            // Both naming families are kept: .V<n> files map to .QWT, .V<n> and .QVM, while
            // .QVM6.V<n> files map to .QWT6, .QVM6.V<n> and .QVM6.
            Assert.Equal(new[] { "m.QWT", "m.V2", "m.QVM", "m.QWT6", "m.QVM6.V2", "m.QVM6" },
                new[] { "m.V16".ToApplicationTemplateFilePath(), "m.V16".ToViewTemplateFilePath(2), "m.V16".ToViewConfigurationFilePath(),
                    "m.QVM6.V6".ToApplicationTemplateFilePath(), "m.QVM6.V6".ToViewTemplateFilePath(2), "m.QVM6.V3".ToViewConfigurationFilePath() });
        }

        [Fact]
        public void PopupRecordsComeInKeyOrderWithTheirLevels()
        {
            var qpt = Write("PARTS.QPT", "\"Parts\"", "2", "9,1,\"*\",\"LINE\"", "9,2,\"*\",\"POS\"", "1", "10,12,\"Name\"");
            var table = new QWtool60.dBase { OpenMode = QWtool60.OpenModes.FileCreate };
            table.Fields.Add("POPUP_CODE", "C", 4, 0, 0);
            table.Fields.Add("NAME", "C", 12, 0, 0);
            // Records are written out of key order, and the reader must return them sorted by key.
            foreach (var (key, name) in new[] { ("0102", "Bolt"), ("01", "Line 1"), ("0101", "Nut") })
            {
                table.InitRecord();
                table[1] = table.EncodeKey(key, 4);
                table[2] = name;
                table.PutRecord(0);
            }
            table.OpenFile(Path.ChangeExtension(qpt, ".QPD"));
            table.CloseFile();

            var records = new QWPopupDataReader().Read(new QWPopupSchemaReader().Read(qpt));
            // Each record gives its key, parent key, level and name: code 01 is level 1 with no
            // parent, while 0101 and 0102 sit under 01 at level 2.
            Assert.Equal(new[] { "01|:1:Line 1", "0101|01:2:Nut", "0102|01:2:Bolt" }, records.Select(r => $"{r.Key}|{r.ParentKey}:{r.Level}:{r.Values.Single()}"));
        }
    }
}
