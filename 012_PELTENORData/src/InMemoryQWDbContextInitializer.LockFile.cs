namespace PELTENOR.Data
{
    public partial class InMemoryQWDbContextInitializer
    {
        /// <summary>
        /// The in-memory store has no file, so there is no lock file either.
        /// </summary>
        public string GetDatabaseLockFilePath(IQWDbContext context, string suffix = null)
        {
            return null;
        }
    }
}
