using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using PELTENOR.Data.Models;
using PELTENOR.Logging;
using PELTENOR.Shared;
using System;

namespace PELTENOR.Data
{
    /// <summary>
    /// Database context for storing PELTENOR configuration.
    /// </summary>
    public class QWDbContext : QWBaseDBContext, IQWDbContext
    {
        /// <summary>
        /// The settings table.
        /// </summary>
        public DbSet<Setting> Settings => Set<Setting>();

        /// <summary>
        /// The users table.
        /// </summary>
        public DbSet<User> Users => Set<User>();

        /// <summary>
        /// The Notification Email Rules table.
        /// </summary>
        public DbSet<NotificationEmailRuleOptions> NotificationEmailRuleOptions => Set<NotificationEmailRuleOptions>();


        /// <summary>
        /// Don't allow database caching. Only used in scenarios where the user may
        /// load and save multiple forms at once.
        /// </summary>
        public override bool AllowLocalCaching => false;

        /// <summary>
        /// The user history (audit) table.
        /// </summary>
        [Obsolete("This is only here for backward compatibility reasons. Auditing is now in it's own database.")]
        public DbSet<UserHistory>? UserHistories => Set<UserHistory>();

        /// <summary>
        /// Creates a new instance of <see cref="QWDbContext"/>
        /// </summary>
        public QWDbContext()
        {
        }

        /// <summary>
        /// Creates a new instance using the given connection string.
        /// </summary>
        /// <param name="connectionString"></param>
        public QWDbContext(string connectionString, QWDbType dbType, bool readOnly)
            : base(connectionString, dbType, readOnly)
        {
        }

        #region TestConnection
        private static readonly QWLogger _logger = new QWLogger(typeof(QWDbContext));

        /// <summary>
        /// Open a DBConnection and ensure that it can be used to write.
        /// This will also try to write an entry to the database, to ensure
        /// that none of the installed triggers are going to cause problems
        /// with writing.
        /// </summary>
        /// <returns></returns>
        protected override bool TestCanCreateWriteConnection()
        {
            // A read-only context never attempts the probe write.
            if (ReadOnly)
            {
                return false;
            }

            _logger.LogDebug("[{name}] Checking connection, attempting to write to db.", nameof(TestCanCreateWriteConnection));
            // The write runs inside a transaction so the test row is never kept; both the success
            // path and the failure path roll it back.
            using (var t = Database.BeginTransaction())
            {
                try
                {
                    // A time-ordered unique name keeps the probe from colliding with a real
                    // setting or with a probe from another session.
                    var newName = $"Test.{Uuid.NewUuidV7()}";
                    Settings.Add(new Setting {  Name = newName, Value = "true" });
                    this.SaveChanges();
                    //Make sure the settings made it into the database 
                    //and the triggers didn't cause problems.
                    var row = Settings.Find(newName);
                    t.Rollback();
                    return row != null;
                }
                catch (Exception ex)
                {
                    // Rolling back before logging releases any lock the failed write may hold, so
                    // a failed probe leaves the database unchanged.
                    t.Rollback();
                    _logger.LogError(ex, "[{name}] Checking connection, failed to write to db.", nameof(TestCanCreateWriteConnection));
                    return false;
                }
            }
        }
        #endregion TestConnection



        #region Update DBModel
        /// <inheritdoc />
        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            // Text columns of the history table get the provider's case-insensitive handling,
            // which for SQLite is the NOCASE collation.
            GetInitializer().SetIgnoreCaseOnTextProperties(modelBuilder.Entity<UserHistory>());

            modelBuilder.Entity<User>()
                .Property(u => u.UserID)
                .ValueGeneratedOnAdd();

            // SetNull keeps history rows when their user is deleted and clears UserID instead of
            // cascading the delete.
            modelBuilder.Entity<UserHistory>()
                .HasOne(o => o.User)
                .WithMany(p => p.UserHistories)
                .HasForeignKey(o => o.UserID)
                .OnDelete(DeleteBehavior.SetNull);
            //Avoid cascade errors here. When we update history in foreign table it throws
            //and error because it's trying to update within itself.
        }
        #endregion Update DBModel
    }
}
