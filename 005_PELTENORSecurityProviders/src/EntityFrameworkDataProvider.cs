/*
 * Stores and reads security users in a database through Entity Framework Core, and keeps security
 * settings in security options rather than in the database. Each user, existence, validation and
 * migration method opens its own short-lived context in a using declaration and disposes it before
 * returning, so no context is shared between calls. Reads map database User entities to UserModel
 * objects, and writes map them back, casting the role, permission and authentication flag enums to
 * and from int. Creating or upgrading the store clears a cached connection string and then runs a
 * migrator. Failures are always logged; some methods rethrow, while others return null, false or a
 * message.
 */
using PELTENOR.Security.Providers;
using System;
using System.Linq;
using Microsoft.EntityFrameworkCore;

namespace PELTENOR.Security.Providers
{
    public class EntityFrameworkDataProvider : Lorvilor.QualityWindow.SecurityModels.ISecurityDataProvider, System.IDisposable
    {
        #region Private Fields
        /// <summary>
        /// _logger carries ordinary messages; _timingLogger is built with an extra true argument
        /// and is used only by the ExecutionTimer wrappers in CreateDataStore, UpgradeDataStore and
        /// DeleteUser.
        /// </summary>
        private static readonly QW.Logging.QWLogger _logger = new QW.Logging.QWLogger(typeof(EntityFrameworkDataProvider));
        private static readonly QW.Logging.QWLogger _timingLogger = new QW.Logging.QWLogger(typeof(EntityFrameworkDataProvider), true);
        /// <summary>
        /// Read once in the constructor and used for every context and migrator this instance
        /// creates.
        /// </summary>
        private readonly PELTENOR.Core.Configuration.Options.SharedConfigConnectionsOptions _connectionsOptions;
        #endregion

        #region Constructors
        public EntityFrameworkDataProvider()
        {
            // Throws if the Connections section is null, so an instance can never exist without
            // connection settings.
            _connectionsOptions = PELTENOR.Core.Configuration.Options.SharedConfigOptions.Create().Connections
                ?? throw new System.InvalidOperationException("Connections configuration is missing.");
        }
        #endregion

        #region Core Methods
        /// <summary>
        /// Lookups (GetUserByID, GetUserByUserName, GetUsers) pass true; writes and the existence,
        /// validation and migration checks pass false. The caller owns the returned context and
        /// must dispose it.
        /// </summary>
        private PELTENOR.Data.QWDbContext GetDbContext(bool readOnly)
        {
            return PELTENOR.Core.Data.QWDbContextFactory.Create(_connectionsOptions, readOnly: readOnly, enablePooling: true);
        }
        #endregion

        #region Data Store Methods

        /// <summary>
        /// Exceptions are logged and not rethrown, so this returns normally even when migration
        /// fails; UpgradeDataStore runs the same steps but rethrows.
        /// </summary>
        public void CreateDataStore()
        {
            new QW.Logging.ExecutionTimer(_timingLogger, "CreateDataStore")
                .Using(timer =>
                {
                    _logger.LogInfo("[{name}], Creating data store.", nameof(CreateDataStore));

                    try
                    {
                        // Clear any cached connection strings for the same database
                        PELTENOR.Core.Data.QWDbMigrator.ClearConnectionStringFromCache(_connectionsOptions.QWDb);

                        // The migrator's context factory calls the QWDbContext constructor
                        // directly with readOnly false, instead of going through GetDbContext and
                        // QWDbContextFactory as the other methods do.
                        var migrator = new PELTENOR.Core.Data.QWDbMigrator(_connectionsOptions.QWDb, _connectionsOptions.DbType, () =>
                        {
                            return new PELTENOR.Data.QWDbContext(
                                connectionString: _connectionsOptions.QWDb,
                                dbType: _connectionsOptions.DbType,
                                readOnly: false);
                        });

                        migrator.Migrate();
                    }
                    catch (System.Exception ex)
                    {
                        _logger.LogError(ex, "[{name}], Failed to create data store.", nameof(CreateDataStore));
                    }
                });
        }

        /// <summary>
        /// Same steps as CreateDataStore, but the exception is rethrown after logging, so callers
        /// see upgrade failures.
        /// </summary>
        public void UpgradeDataStore()
        {
            new QW.Logging.ExecutionTimer(_timingLogger, "UpgradeDataStore")
                .Using(timer =>
                {
                    _logger.LogInfo("[{name}], Upgrading data store.", nameof(UpgradeDataStore));

                    try
                    {
                        // Clear any cached connection strings for the same database
                        PELTENOR.Core.Data.QWDbMigrator.ClearConnectionStringFromCache(_connectionsOptions.QWDb);

                        var migrator = new PELTENOR.Core.Data.QWDbMigrator(_connectionsOptions.QWDb, _connectionsOptions.DbType, () =>
                        {
                            return new PELTENOR.Data.QWDbContext(
                                connectionString: _connectionsOptions.QWDb,
                                dbType: _connectionsOptions.DbType,
                                readOnly: false);
                        });

                        migrator.Migrate();
                    }
                    catch (System.Exception ex)
                    {
                        _logger.LogError(ex, "[{name}], Failed to upgrade data store.", nameof(UpgradeDataStore));
                        throw;
                    }
                });
        }

        /// <summary>
        /// Returns false both when the database is absent and when the check itself throws, so a
        /// false result does not tell these cases apart.
        /// </summary>
        public bool DataStoreExists()
        {
            try
            {
                using var dbContext = this.GetDbContext(false);

                var exists = dbContext.DatabaseExists();

                _logger.LogDebug("[{name}], Data store exists: {Exists}", nameof(DataStoreExists), exists);

                return exists;
            }
            catch (System.Exception ex)
            {
                _logger.LogError(ex, "[{name}], Failed to check if data store exists.", nameof(DataStoreExists));

                return false;
            }
        }
        #endregion

        #region IUserStore<User> Members

        /// <summary>
        /// The row is found by primary key UserID alone; UserName is used only in log messages.
        /// </summary>
        public void DeleteUser(Lorvilor.QualityWindow.SecurityModels.UserModel model)
        {
            new QW.Logging.ExecutionTimer(_timingLogger, "DeleteUser")
                .Using(timer =>
                {
                    _logger.LogInfo("[{name}], Deleting user: {UserName} id: {UserID}", nameof(DeleteUser), model.UserName, model.UserID);

                    try
                    {
                        using var dbContext = this.GetDbContext(false);

                        var user = dbContext.Users.Find(model.UserID);

                        if (user is null)
                        {
                            _logger.LogWarning("[{name}], User not found: {UserName} id: {UserID}", nameof(DeleteUser), model.UserName, model.UserID);
                            // A missing user is logged as a warning and not treated as an error,
                            // so deleting an absent ID completes without an exception.
                            return;
                        }

                        dbContext.Users.Remove(user);

                        dbContext.SaveChanges();
                    }
                    catch (System.Exception ex)
                    {
                        _logger.LogError(ex, "[{name}], Failed to delete user: {UserName} id: {UserID}", nameof(DeleteUser), model.UserName, model.UserID);
                        throw;
                    }
                });
        }

        /// <summary>
        /// Nothing is held between calls, because each method creates and disposes its own context.
        /// </summary>
        public void Dispose()
        {
            // we will dispose context as we use it!
        }

        /// <summary>
        /// Returns the user with matching id or null if no match exists
        /// </summary>
        public Lorvilor.QualityWindow.SecurityModels.UserModel? GetUserByID(int id)
        {
            // Any exception is logged and turned into null, so a caller cannot tell a missing user
            // from a failed query.
            _logger.LogInfo("[{name}], Getting user by ID: {UserID}", nameof(GetUserByID), id);

            try
            {
                using var dbContext = this.GetDbContext(true);

                var user = dbContext.Users.Find(id);

                if (user is null)
                {
                    return null;
                }

                return this.MapUserModel(user);
            }
            catch (System.Exception ex)
            {
                _logger.LogError(ex, "[{name}], Failed to get user by ID: {UserID}", nameof(GetUserByID), id);
                return null;
            }
        }

        /// <summary>
        /// Returns the user with matching username making username comparision case insesitive one the fly or null if no match exist
        /// </summary>
        public Lorvilor.QualityWindow.SecurityModels.UserModel? GetUserByUserName(string userName)
        {
            _logger.LogInfo("[{name}], Getting user by name: {UserName}", nameof(GetUserByUserName), userName);

            try
            {
                using var dbContext = this.GetDbContext(true);

                // Both sides are lowercased, so the filter matches regardless of case and can
                // return more than one row when stored names differ only by case.
                var users = dbContext.Users
                    .Where(u => u.UserName.ToLower() == userName.ToLower())
                    .ToList();

                if (users.Count == 0)
                {
                    return null;
                }

                // A single case-insensitive match is returned even if its case differs: a request
                // for "ADMIN" finds a lone "Admin" row.
                if (users.Count == 1)
                {
                    return this.MapUserModel(users[0]);
                }


                //Now we know we have multiple matches we need to do a case sensitive compare...
                var exactMatch = users.FirstOrDefault(u => u.UserName == userName);

                // With several matches only an exact, case-sensitive name wins: stored "Admin" and
                // "admin", a request for "admin" returns the second, and a request for "ADMIN"
                // matches neither and gets null.
                if (exactMatch is null)
                {
                    return null;
                }

                return this.MapUserModel(exactMatch);
            }
            catch (System.Exception ex)
            {
                _logger.LogError(ex, "[{name}], Failed to get user by name: {UserName}", nameof(GetUserByUserName), userName);
                return null;
            }
        }

        /// <summary>
        /// Returns all users...
        /// </summary>
        public System.Collections.Generic.IEnumerable<Lorvilor.QualityWindow.SecurityModels.UserModel> GetUsers()
        {
            // Unlike the other lookups, failures here are rethrown rather than turned into null.
            _logger.LogInfo("[{name}], Getting all users.", nameof(GetUsers));

            try
            {
                using var dbContext = this.GetDbContext(true);

                var users = new System.Collections.Generic.List<Lorvilor.QualityWindow.SecurityModels.UserModel>();

                // Every row is mapped into a list before the context is disposed, so the caller
                // gets a complete, materialized list and not a deferred query over a disposed
                // context.
                foreach (var u in dbContext.Users)
                {
                    users.Add(this.MapUserModel(u));
                }

                return users;
            }
            catch (System.Exception ex)
            {
                _logger.LogError(ex, "[{name}], Failed to get all users.", nameof(GetUsers));
                throw;
            }
        }
        #endregion

        #region Lookup Mappers

        /// <summary>
        /// Copies every column, including Password and PasswordSalt, and casts the stored int
        /// columns back to the flag enums.
        /// </summary>
        private Lorvilor.QualityWindow.SecurityModels.UserModel MapUserModel(PELTENOR.Data.Models.User user)
        {
            return new Lorvilor.QualityWindow.SecurityModels.UserModel
            {
                UserID = user.UserID,
                UserName = user.UserName,
                Password = user.Password,
                PasswordExpiryDate = user.PasswordExpiryDate,
                PasswordSalt = user.PasswordSalt,
                Email = user.Email,
                Domain = user.Domain,
                FullName = user.FullName,
                IsLocked = user.IsLocked,
                IsDisabled = user.IsDisabled,
                Roles = (Shared.SecurityRoleFlags)user.Roles,
                Permissions = (Shared.SecurityPermissionFlags)user.Permissions,
                CreatedDate = user.CreatedDate,
                LastModifiedDate = user.LastModifiedDate,
                LastLoginDate = user.LastLoginDate,
                Authentications = (Shared.SecurityAuthenticationFlags)user.Authentications,
                UserData = user.UserData
            };
        }

        /// <summary>
        /// Builds a new, untracked entity that includes UserID; InsertUser zeroes that ID on the
        /// model before calling this.
        /// </summary>
        private PELTENOR.Data.Models.User MapUser(Lorvilor.QualityWindow.SecurityModels.UserModel user)
        {
            return new PELTENOR.Data.Models.User
            {
                UserID = user.UserID,
                UserName = user.UserName,
                Password = user.Password,
                PasswordExpiryDate = user.PasswordExpiryDate,
                PasswordSalt = user.PasswordSalt,
                Email = user.Email,
                Domain = user.Domain,
                FullName = user.FullName,
                IsLocked = user.IsLocked,
                IsDisabled = user.IsDisabled,
                Roles = (int)user.Roles,
                Permissions = (int)user.Permissions,
                CreatedDate = user.CreatedDate,
                LastModifiedDate = user.LastModifiedDate,
                LastLoginDate = user.LastLoginDate,
                Authentications = (int)user.Authentications,
                UserData = user.UserData
            };
        }

        /// <summary>
        /// Copies every field except UserID onto an entity already tracked by the context, so the
        /// following SaveChanges writes these values as an update. CreatedDate is also taken from
        /// the model, so it is overwritten with whatever the caller supplies.
        /// </summary>
        private void MapToExistingUser(Lorvilor.QualityWindow.SecurityModels.UserModel model, PELTENOR.Data.Models.User user)
        {
            user.UserName = model.UserName;
            user.Password = model.Password;
            user.PasswordExpiryDate = model.PasswordExpiryDate;
            user.PasswordSalt = model.PasswordSalt;
            user.Email = model.Email;
            user.Domain = model.Domain;
            user.FullName = model.FullName;
            user.IsLocked = model.IsLocked;
            user.IsDisabled = model.IsDisabled;
            user.Roles = (int)model.Roles;
            user.Permissions = (int)model.Permissions;
            user.CreatedDate = model.CreatedDate;
            user.LastModifiedDate = model.LastModifiedDate;
            user.LastLoginDate = model.LastLoginDate;
            user.Authentications = (int)model.Authentications;
            user.UserData = model.UserData;
        }
        #endregion

        #region IUserCreator Members
        public void InsertUser(Lorvilor.QualityWindow.SecurityModels.UserModel model)
        {
            // The null-conditional is needed because this log line runs before the null check
            // below.
            _logger.LogInfo("[{name}], Inserting user: {UserName}", nameof(InsertUser), model?.UserName);

            if (model is null)
            {
                _logger.LogWarning("[{name}], User model is null.", nameof(InsertUser));
                throw new System.ArgumentNullException(nameof(model));
            }

            try
            {
                using var dbContext = this.GetDbContext(false);

                // The duplicate check runs in the same context before anything is added; its
                // InvalidOperationException is caught below, logged again and rethrown.
                this.EnsureUserNameDoesNotExist(dbContext, model.UserName);

                // The entity is added with the default key value. This changes the caller's model,
                // and it still holds 0 after saving, because the saved entity is a separate object
                // created by MapUser.
                model.UserID = 0;

                var user = this.MapUser(model);

                dbContext.Users.Add(user);

                dbContext.SaveChanges();
            }
            catch (System.Exception ex)
            {
                _logger.LogError(ex, "[{name}], Failed to insert user: {UserName}", nameof(InsertUser), model.UserName);
                throw;
            }
        }

        /// <summary>
        /// Compares lowercased names, matching the case-insensitive lookup in GetUserByUserName, so
        /// "Bob" is rejected when "bob" exists.
        /// </summary>
        private void EnsureUserNameDoesNotExist(PELTENOR.Data.QWDbContext dbContext, string userName)
        {
            if (dbContext.Users.Any(u => u.UserName.ToLower() == userName.ToLower()))
            {
                _logger.LogWarning("[{name}], User already exists: {UserName}", nameof(EnsureUserNameDoesNotExist), userName);
                throw new System.InvalidOperationException("User already exists: " + userName + ".");
            }
        }

        #endregion

        #region IUserUpdater Members

        public void UpdateUser(Lorvilor.QualityWindow.SecurityModels.UserModel model)
        {
            // Uses the null-conditional for the same reason as InsertUser: logging comes before
            // the null check.
            _logger.LogInfo("[{name}], Updating user: {UserName}", nameof(UpdateUser), model?.UserName);

            if (model is null)
            {
                _logger.LogWarning("[{name}], User model is null.", nameof(UpdateUser));
                throw new System.ArgumentNullException(nameof(model));
            }

            try
            {
                using var dbContext = this.GetDbContext(false);

                // First throws InvalidOperationException when no row has this ID; the catch logs
                // it and rethrows it.
                var user = dbContext.Users.First(u => u.UserID == model.UserID);

                // The duplicate check is skipped when the name changes only in case, because that
                // check would otherwise find the user's own row. Renaming "bob" to "Bob" skips it,
                // while renaming "bob" to "alice" runs it.
                if (user.UserName.Equals(model.UserName, System.StringComparison.CurrentCultureIgnoreCase) == false)
                {
                    this.EnsureUserNameDoesNotExist(dbContext, model.UserName);
                }

                this.MapToExistingUser(model, user);

                dbContext.SaveChanges();
            }
            catch (System.Exception ex)
            {
                _logger.LogError(ex, "[{name}], Failed to update user: {UserName}", nameof(UpdateUser), model.UserName);
                throw;
            }
        }

        #endregion

        #region ISettingsProvider Members
        /// <summary>
        /// Settings come from SecurityOptions created on each call, not from the database; the key
        /// is echoed back with whatever GetOptionByKey returns for it.
        /// </summary>
        public Lorvilor.QualityWindow.SecurityModels.KeyValueModel GetSettingByKey(string key)
        {
            PELTENOR.Core.Configuration.Options.SecurityOptions options = PELTENOR.Core.Configuration.Options.SecurityOptions.Create();

            return new Lorvilor.QualityWindow.SecurityModels.KeyValueModel
            {
                Key = key,
                Value = options.GetOptionByKey(key)
            };
        }

        /// <summary>
        /// Insert and update both call SetOptionByKey with the same arguments, so they behave the
        /// same. Failures are logged and swallowed, and the caller is not told that the value was
        /// not stored.
        /// </summary>
        public void InsertSetting(Lorvilor.QualityWindow.SecurityModels.KeyValueModel model)
        {
            _logger.LogInfo("[{name}], Inserting setting: {Key}", nameof(InsertSetting), model.Key);

            try
            {
                PELTENOR.Core.Configuration.Options.SecurityOptions options = PELTENOR.Core.Configuration.Options.SecurityOptions.Create();

                options.SetOptionByKey(model.Key, model.Value);
            }
            catch (System.Exception ex)
            {
                _logger.LogError(ex, "[{name}], Failed to insert setting: {Key}", nameof(InsertSetting), model.Key);
                return;
            }
        }

        public void UpdateSetting(Lorvilor.QualityWindow.SecurityModels.KeyValueModel model)
        {
            _logger.LogInfo("[{name}], Updating setting: {Key}", nameof(UpdateSetting), model.Key);

            try
            {
                PELTENOR.Core.Configuration.Options.SecurityOptions options = PELTENOR.Core.Configuration.Options.SecurityOptions.Create();

                options.SetOptionByKey(model.Key, model.Value);
            }
            catch (System.Exception ex)
            {
                _logger.LogError(ex, "[{name}], Failed to update setting: {Key}", nameof(UpdateSetting), model.Key);
                return;
            }
        }
        #endregion

        #region Validation Methods

        /// <summary>
        /// An empty string means success; any other return is a message for display. Connectivity
        /// is checked before the read-write check because the second check is only meaningful once
        /// a connection succeeds.
        /// </summary>
        public string ValidateConnection()
        {
            try
            {
                using var dbContext = this.GetDbContext(false);

                if (dbContext.Database.CanConnect() == false)
                {
                    return "Unable to connect to the database.";
                }

                if (dbContext.EnsureCanCreateReadWriteConnections() == false)
                {
                    return "The connection is read-only.";
                }

                return String.Empty;
            }
            catch (System.Exception ex)
            {
                // An exception produces the same read-only message as a failed read-write check,
                // so the returned text alone does not tell these cases apart; the log holds the
                // exception.
                _logger.LogError(ex, "[{name}], Connection validation failed due to exception: {Message}", nameof(ValidateConnection), ex.Message);
                return "The connection is read-only.";
            }
        }

        #endregion

        #region Migration Methods

        /// <summary>
        /// Returns true when the database has migrations that have not been applied yet. A failure
        /// to read the store is logged and reported as false, the same as no pending migrations.
        /// </summary>
        public bool DatabaseHasMigrations()
        {
            try
            {
                using var dbContext = this.GetDbContext(false);

                return dbContext.Database.GetPendingMigrations().Any();
            }
            catch (System.Exception ex)
            {
                _logger.LogError(ex, "[{name}], Failed to read data store.", nameof(DatabaseHasMigrations));

                return false;
            }
        }

        #endregion
    }
}
