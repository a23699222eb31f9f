using System;
using System.IO;

namespace PELTENOR.Shared
{
    /// <summary>
    /// Path checks that answer false or null for a path that cannot be parsed, instead of throwing.
    /// </summary>
    public static class PathUtils
    {
        /// <summary>
        /// The directory of the path; null for a root, an empty or an invalid path.
        /// </summary>
        public static string GetDirectoryNameSafe(string path)
        {
            if (string.IsNullOrWhiteSpace(path))
                return null;

            try
            {
                return Path.GetDirectoryName(path);
            }
            catch (Exception ex) when (ex is ArgumentException || ex is PathTooLongException)
            {
                return null;
            }
        }

        /// <summary>
        /// True when the file lies under the user's temporary folder (for example an application
        /// opened from an e-mail attachment).
        /// </summary>
        public static bool IsFileInTempFolder(string filePath)
        {
            if (!TryGetFullPath(filePath, out var fullPath))
                return false;

            var tempPath = Path.GetFullPath(Path.GetTempPath());
            return fullPath.StartsWith(tempPath, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// True for a UNC path (\\server\share\...) or a path on a mapped network drive.
        /// </summary>
        public static bool IsNetworkPath(string path)
        {
            if (string.IsNullOrWhiteSpace(path))
                return false;

            if (path.StartsWith(@"\\") || path.StartsWith("//"))
                return true;

            try
            {
                var root = Path.GetPathRoot(path);
                return !string.IsNullOrEmpty(root) && new DriveInfo(root).DriveType == DriveType.Network;
            }
            catch (Exception ex) when (ex is ArgumentException || ex is IOException)
            {
                return false;
            }
        }

        public static bool TryGetFullPath(string path, out string fullPath)
        {
            fullPath = null;
            if (string.IsNullOrWhiteSpace(path))
                return false;

            try
            {
                fullPath = Path.GetFullPath(path);
                return true;
            }
            catch (Exception ex) when (ex is ArgumentException || ex is NotSupportedException || ex is PathTooLongException || ex is System.Security.SecurityException)
            {
                return false;
            }
        }

        /// <summary>
        /// Shortens a path to maxLength characters by replacing its middle with the ellipsis,
        /// keeping the root and the end (the file name).
        /// </summary>
        public static string TruncatePath(string path, int maxLength, string ellipsis)
        {
            if (path == null || path.Length <= maxLength)
                return path;

            var root = GetRootSafe(path);
            var tailLength = maxLength - root.Length - ellipsis.Length;
            if (tailLength <= 0)
                return ellipsis + path.Substring(path.Length - Math.Max(0, maxLength - ellipsis.Length));

            return root + ellipsis + path.Substring(path.Length - tailLength);
        }

        private static string GetRootSafe(string path)
        {
            try
            {
                return Path.GetPathRoot(path) ?? string.Empty;
            }
            catch (ArgumentException)
            {
                return string.Empty;
            }
        }
    }
}
