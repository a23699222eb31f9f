/*
 * Requests and carries out a cache flush through an empty marker file, whose presence rather than
 * content is the request. CreateFlushCacheRequest writes the marker into a command folder under
 * the machine-wide application data path. Execute empties the cache folder under that same path.
 */
using QW.Logging;
using System;
using System.IO;

namespace PELTENOR.AgentService
{
    enum WorkerCommands
    {
        Shutdown,
        FlushCache
    }

    internal sealed class FlushCacheCommand
    {
        static readonly QWLogger _logger = new QWLogger(typeof(FlushCacheCommand));

        public static void CreateFlushCacheRequest()
        {
            string commonAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
            string folder = Path.Combine(commonAppDataPath, "Lorvilor", "QW6", "AgentService", "Commands");
            // Creates the folder and any missing parents; an existing folder is left as is.
            Directory.CreateDirectory(folder);
            string file = Path.Combine(folder, "flushcache.qwa");
            // An existing marker means a request is already pending, so it is logged and left
            // untouched.
            if (File.Exists(file))
            {
                _logger.LogError("[{name}] Command already requested: {path}", nameof(CreateFlushCacheRequest), file);
                return;
            }
            try
            {
                File.WriteAllText(file, string.Empty);
                _logger.LogInfo("[{name}] Created flush cache command file: {file}", nameof(CreateFlushCacheRequest), file);
            }
            catch (Exception e)
            {
                _logger.LogError(e, "[{name}] Error creating flush cache command file: {file}", nameof(CreateFlushCacheRequest), file);
            }
        }

        public void Execute()
        {
            string commonAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
            string cacheFolder = Path.Combine(commonAppDataPath, "Lorvilor", "QW6", "cache");
            // No cache folder means nothing to flush.
            if (!Directory.Exists(cacheFolder))
                return;
            // Lists only top-level files, so subfolders and their contents survive.
            string[] files = Directory.GetFiles(cacheFolder);
            foreach (string file in files)
            {
                // Catching per file lets one undeletable file not stop the rest.
                try
                {
                    File.Delete(file);
                }
                catch(Exception ex)
                {
                    _logger.LogError(ex, "[{name}] Error deleting file: {file}", nameof(FlushCacheCommand), file);
                }
            }
        }
    }
}
