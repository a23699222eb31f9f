/*
 * Integration tests that build each PELTENOR database by migration in a temp folder and then write
 * and read through the contexts. Most tests migrate a fresh database with Migrated, save through a
 * writable context and read back through a read-only one. The others check how SaveChanges
 * behaves: the order of interceptor calls, how constraint errors are classified, and whether a
 * read-only context refuses writes. Dispose deletes the folder and every file in it.
 */
using Microsoft.EntityFrameworkCore;
using PELTENOR.Data.ApplicationModels;
using PELTENOR.Data.AuditLogModels;
using PELTENOR.Data.Models;
using PELTENOR.Data.Utils;
using Xunit;

namespace PELTENOR.Data.Tests
{
    public class DataTests : IDisposable
    {
        /// <summary>
        /// xUnit makes a new instance for each test, so every test gets its own empty folder and no
        /// database carries over between tests.
        /// </summary>
        private readonly string _dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "qwdata" + Guid.NewGuid().ToString("N"))).FullName;

        public void Dispose() => Directory.Delete(_dir, true);

        private static T Migrated<T>(T db) where T : QWBaseDBContext
        {
            // Before migration the database must fail TryConnection, and after Migrate it must
            // pass. For a writable context, passing also includes the write check.
            Assert.False(db.TryConnection());
            db.Database.Migrate();
            Assert.True(db.TryConnection());
            return db;
        }

        [Fact]
        public void SharedDatabaseIsCreatedByMigration()
        {
            var cs = "Data Source=" + Path.Combine(_dir, "QWDATA.QWSDB");
            using (var db = Migrated(new QWDbContext(cs, QWDbType.Sqlite, false)))
            {
                db.Users.Add(new User { UserName = "ann" });
                db.SaveChanges();
            }
            // A second, read-only context must see the saved row, so the data reached the file and
            // not only the first context's tracker.
            using (var db = new QWDbContext(cs, QWDbType.Sqlite, true))
                Assert.Equal("ann", db.Users.Single().UserName);
        }

        [Fact]
        public void ApplicationAuditLogDatabaseIsCreatedByMigration()
        {
            var cs = QWAuditLogsDbContext.BuildApplicationLogsLocalConnectionString(Path.Combine(_dir, "Plant.QWT6"));
            using (var db = Migrated(new QWAuditLogsDbContext(cs, QWDbType.MsAccess, false)))
            {
                db.UserAuditLogs.Add(new UserAuditLog { ChangeType = "Added", TargetUserName = "ann", ActorUserName = "bob", FieldName = "UserName", MachineName = "m", Source = "test" });
                db.SaveChanges();
            }
            // The connection-string builder derives the audit log file name from the application
            // path, and the test checks that the file appears in the same folder.
            Assert.True(File.Exists(Path.Combine(_dir, "Plant.LOGS.QWSDB6")));
            using (var db = new QWAuditLogsDbContext(cs, QWDbType.MsAccess, true))
                Assert.Equal("bob", db.UserAuditLogs.Single().ActorUserName);
        }

        [Fact]
        public void ApplicationDatabaseIsCreatedByMigration()
        {
            var cs = QWApplicationDbContext.BuildConnectionString(Path.Combine(_dir, "Plant.QWT6"));
            using (var db = Migrated(new QWApplicationDbContext(cs, QWDbType.MsAccess, false)))
            {
                var variable = new ApplicationVariable { VariableNo = 1, Name = "Temp" };
                variable.Alarms.Add(new Alarm { RuleName = "High", CreatedBy = "ann" });
                db.ApplicationVariables.Add(variable);
                db.SaveChanges();
            }
            Assert.True(File.Exists(Path.Combine(_dir, "Plant.QWSDB6")));
            using (var db = new QWApplicationDbContext(cs, QWDbType.MsAccess, true))
                Assert.Equal("Temp", db.Alarms.Include(a => a.ApplicationVariable).Single(a => a.RuleName == "high").ApplicationVariable.Name);
        }

        private class RecordingInterceptor : IQWSaveChangesInterceptor
        {
            /// <summary>
            /// Single() in both handlers means the context must track exactly one entry each time a
            /// hook runs.
            /// </summary>
            public List<string> Calls = new List<string>();
            public void OnSavingChanges(QWBaseDBContext context) => Calls.Add("saving " + context.ChangeTracker.Entries().Single().State);
            public void OnChangesSaved(QWBaseDBContext context) => Calls.Add("saved " + context.ChangeTracker.Entries().Single().State);
        }

        [Fact]
        public void SaveInterceptorsRunAroundSaveChanges()
        {
            var interceptor = new RecordingInterceptor();
            var cs = "Data Source=" + Path.Combine(_dir, "QWDATA.QWSDB");
            // A throwaway context does the migration and is disposed, so the context under test
            // tracks only the new setting.
            Migrated(new QWDbContext(cs, QWDbType.Sqlite, false)).Dispose();
            using var db = new QWDbContext(cs, QWDbType.Sqlite, false);
            db.UseOnSaveChangesInterceptor(interceptor);
            var setting = new Models.Setting { Name = "A", Value = "1" };
            db.Settings.Add(setting);
            db.SaveChanges();
            // The entry is still Added when OnChangesSaved runs, because SaveChanges defers
            // AcceptAllChanges until after the interceptors. Only after that does it become
            // Unchanged.
            Assert.Equal(new[] { "saving Added", "saved Added" }, interceptor.Calls);
            Assert.Equal(EntityState.Unchanged, db.Entry(setting).State);
        }

        [Fact]
        public void DuplicateVariableNumberIsAUniqueConstraintViolation()
        {
            using var db = Migrated(new QWApplicationDbContext(QWApplicationDbContext.BuildConnectionString(Path.Combine(_dir, "Plant.QWT")), QWDbType.MsAccess, false));
            db.ApplicationVariables.Add(new ApplicationVariable { VariableNo = 7 });
            db.ApplicationVariables.Add(new ApplicationVariable { VariableNo = 7 });
            // Two variables share VariableNo 7, so the save fails and IsUniqueConstraintViolation
            // must recognise the error.
            Assert.True(Assert.Throws<DbUpdateException>(() => db.SaveChanges()).IsUniqueConstraintViolation());
        }

        [Fact]
        public void MissingRequiredValueIsNotAUniqueConstraintViolation()
        {
            using var db = Migrated(new QWApplicationDbContext(QWApplicationDbContext.BuildConnectionString(Path.Combine(_dir, "Plant.QWT")), QWDbType.MsAccess, false));
            // The alarm has no CreatedBy, so the save fails for another reason and the same check
            // must return false.
            db.ApplicationVariables.Add(new ApplicationVariable { VariableNo = 7, Alarms = { new Alarm { RuleName = "High" } } });
            Assert.False(Assert.Throws<DbUpdateException>(() => db.SaveChanges()).IsUniqueConstraintViolation());
        }

        [Fact]
        public void ReadOnlyContextRefusesWrites()
        {
            var cs = "Data Source=" + Path.Combine(_dir, "QWDATA.QWSDB");
            Migrated(new QWDbContext(cs, QWDbType.Sqlite, false)).Dispose();
            using var db = new QWDbContext(cs, QWDbType.Sqlite, true);
            // A read-only context reports that it cannot write, and a save through it must fail
            // with DbUpdateException.
            Assert.False(db.EnsureCanCreateReadWriteConnections());
            db.Settings.Add(new Models.Setting { Name = "A", Value = "1" });
            Assert.Throws<DbUpdateException>(() => db.SaveChanges());
        }
    }
}
