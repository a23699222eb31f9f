/*
 * Moves security data from the Access database into the database behind
 * EntityFrameworkDataProvider as a post-install task. CanTaskRun gates Run: the Access database
 * must answer and the target must look empty. Run copies users first, then settings, and ends by
 * writing an AccessMigrationLog setting. CurrentSecurityDbHasData reads that same setting, so once
 * a migration finishes, later runs are skipped.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security.Principal;
using Lorvilor.QualityWindow.SecurityDomain;
using Lorvilor.QualityWindow.SecurityModels;
using PELTENOR.Security.Providers;

namespace PELTENOR.PostInstallTasks.AccessMigration
{
    public class AccessToSqliteMigration : BasePostInstallTask
    {
        /// <summary>
        /// The expression body builds a new instance on every read, so no state is shared between
        /// callers.
        /// </summary>
        public static AccessToSqliteMigration Instance => new AccessToSqliteMigration();

        public override bool RequireUI()
        {
            return true;
        }

        public override bool CanTaskRun()
        {
            // If the target connection fails validation, CurrentSecurityDbHasData returns false,
            // so an unreachable target still counts as empty here.
            return CanReachAccessSecurityDatabase() && !CurrentSecurityDbHasData();
        }

        public override bool Run()
        {
            MigrateUsers();
            MigrateSettings();
            // Always reports success; it never returns false.
            return true;
        }

        private void MigrateUsers()
        {
            Log("Migrating users from Access security db to new security db.");

            IEnumerable<UserModel> users = GetUsers();

            var sqLiteDataProvider = new EntityFrameworkDataProvider();

            foreach (UserModel user in users)
            {
                // Users are matched by user name only, so an existing account with the same name
                // is kept unchanged rather than overwritten.
                if (sqLiteDataProvider.GetUserByUserName(user.UserName) != null)
                {
                    Log("User " + user.UserName + " already exists db. Skipping.");
                    continue;
                }

                sqLiteDataProvider.InsertUser(user);
            }

            Log("Users migrated.");
        }

        private void MigrateSettings()
        {
            Log("Migrating settings from Access security db to new security db.");

            var dbSecurityDataProvider = new DbSecurityDataProvider();

            IEnumerable<KeyValueModel> oldSettings = dbSecurityDataProvider.GetSettings();

            var sqLiteDataProvider = new EntityFrameworkDataProvider();

            // Unlike users, settings are inserted with no check for an existing key.
            foreach (KeyValueModel setting in oldSettings)
            {
                sqLiteDataProvider.InsertSetting(setting);
            }

            // This marker must be written last, after all settings, because any non-blank value of
            // it makes CurrentSecurityDbHasData report the target as already migrated. The value
            // records the UTC time, the machine name and the Windows account that ran the task.
            sqLiteDataProvider.InsertSetting(new KeyValueModel
            {
                Key = "AccessMigrationLog",
                Value = $"{DateTime.UtcNow} - {Environment.MachineName} - {WindowsIdentity.GetCurrent().Name}"
            });

            Log("Settings migrated.");
        }

        private IEnumerable<UserModel> GetUsers()
        {
            var dbSecurityDataProvider = new DbSecurityDataProvider();
            return dbSecurityDataProvider.GetUsers();
        }

        private bool CanReachAccessSecurityDatabase()
        {
            var dbSecurityDataProvider = new DbSecurityDataProvider();

            string validationResult = dbSecurityDataProvider.ValidateConnection();
            if (!string.IsNullOrWhiteSpace(validationResult))
            {
                Log("Cannot reach Access security db: " + validationResult);
                return false;
            }

            Log("Access security db reachable.");
            return true;
        }
        
        private bool CurrentSecurityDbHasData()
        {
            var sqLiteDataProvider = new EntityFrameworkDataProvider();

            string validationResult = sqLiteDataProvider.ValidateConnection();
            if (!string.IsNullOrWhiteSpace(validationResult))
            {
                return false;
            }

            KeyValueModel migrationLogSetting = sqLiteDataProvider.GetSettingByKey("AccessMigrationLog");
            // The log marker is checked before users because it also covers a migration that
            // copied settings but no users.
            if (!string.IsNullOrWhiteSpace(migrationLogSetting.Value))
            {
                Log("Migration log found: " + migrationLogSetting.Value + ". Skipping migrating from Access security db. Database was already migrated");
                return true;
            }

            IEnumerable<UserModel> users = sqLiteDataProvider.GetUsers();
            if (users.Any())
            {
                Log("Current security db already has users. Skipping migrating from Access security db.");
                return true;
            }

            return false;
        }
    }
}
