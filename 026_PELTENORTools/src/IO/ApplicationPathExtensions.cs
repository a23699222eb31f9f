using System;
using System.IO;
using System.Security;

namespace PELTENOR.Tools.IO
{
    public static class ApplicationPathExtensions
    {
        /// <summary>
        /// Convert an absolute file path to a path relative to the application's folder, or return the path unchanged if conversion is not possible.
        /// </summary>
        /// <param name="path">The absolute file path to be converted.</param>
        /// <param name="applicationPath">The application path used to compute the relative path.</param>
        /// <returns>File path relative to the application's folder or the unchanged path.</returns>
        /// <example>
        /// <example>
        /// <code>
        /// // Get the relative path
        /// string applicationPath = @"C:\Program Files\";
        /// string filePath = @"C:\Program Files\Folder\Projects\Data.project";
        /// 
        /// string relativePath = filePath.ToRelativePath(applicationPath);
        /// 
        /// relativePath returns "Folder\Projects\Data.project"
        /// </code>
        /// <code>
        /// // No conversion is possible
        /// string applicationPath = @"C:\Program Files\";
        /// string filePath = @"C:\Software\Folder\Projects\Data.project";
        /// 
        /// string relativePath = filePath.ToRelativePath(applicationPath);
        /// 
        /// relativePath returns filePath (no conversion is possible)
        /// </code>
        /// </example>
        /// </example>
        public static string ToRelativePath(this string path, string applicationPath)
        {
            if (!applicationPath.IsValidFilePath() || !path.IsValidFilePath())
            {
                return path;
            }

            string applicationRoot;
            string fullPath;
            try
            {
                // The application path's last segment is dropped as a file name, so "C:\Program
                // Files\" keeps "C:\Program Files" while "C:\Program Files" without the trailing
                // separator yields "C:\".
                applicationRoot = Path.GetDirectoryName(Path.GetFullPath(applicationPath))
                                  ?? Path.GetPathRoot(applicationPath)
                                  ?? string.Empty;

                // A relative path is resolved against the application folder, so relative input
                // comes back normalised, with "." and ".." segments collapsed.
                fullPath = Path.IsPathRooted(path)
                    ? Path.GetFullPath(path)
                    : Path.GetFullPath(Path.Combine(applicationRoot, path));
            }
            catch (Exception exception) when (exception is ArgumentException ||
                                                 exception is SecurityException ||
                                                 exception is NotSupportedException ||
                                                 exception is PathTooLongException)
            {
                // Invalid path characters, path too long, unsupported path format, or security error
                return path;
            }

            // If the path to the application isn't contained in the path, don't do any conversion
            if (!fullPath.Equals(applicationRoot, StringComparison.InvariantCultureIgnoreCase) &&
                !fullPath.StartsWith(applicationRoot.EndsWith("\\") ? applicationRoot : applicationRoot + "\\", StringComparison.InvariantCultureIgnoreCase))
            {
                return path;
            }

            try
            {
                // Without the trailing separator, MakeRelativeUri treats the last folder as a file
                // and the result would include that folder name again.
                Uri rootUri = new Uri(applicationRoot.EndsWith("\\") ? applicationRoot : applicationRoot + "\\");
                Uri pathUri = new Uri(fullPath);
                // MakeRelativeUri escapes characters such as spaces as %20 and uses forward
                // slashes, so both are reverted for a Windows path.
                return Uri.UnescapeDataString(rootUri.MakeRelativeUri(pathUri).ToString().Replace('/', Path.DirectorySeparatorChar));
            }
            catch
            {
                return path;
            }
        }

        /// <summary>
        /// Determines whether the specified path contains only valid path characters and is not empty or null.
        /// </summary>
        /// <param name="path">The string to test.</param>
        /// <returns>True if the string contains only valid path characters and is not empty or null, otherwise false.</returns>
        public static bool IsValidFilePath(this string path)
        {
            if (string.IsNullOrWhiteSpace(path))
            {
                return false;
            }

            // A colon is only allowed in a rooted path such as "C:\data"; "data:1" is rejected
            // here because GetFullPath would refuse it.
            if (path.Contains(":") && !Path.IsPathRooted(path))
            {
                return false;
            }

            char[] invalidChars = Path.GetInvalidPathChars();
            // GetInvalidPathChars does not include wildcards or colons, so "*.txt" still passes
            // this check.
            return path.IndexOfAny(invalidChars) == -1;
        }

        /// <summary>
        /// Returns an absolute file path based on a file path that is relative to the application.
        /// </summary>
        /// <param name="path">File path relative to the application's default path.</param>
        /// <param name="applicationPath">The application path used to resolve the relative path.</param>
        /// <returns>Absolute file path, or the unchanged path if either argument is null or empty.</returns>
        /// <example>
        /// <code>
        /// // Absolute file path based on a file path that is relative to the application.
        /// string path = @"Projects\Data.project";
        /// 
        /// string filePath = path.ToAbsolutePath(@"C:\Program Files\Folder\");
        /// 
        /// // filePath contains "C:\Program Files\Folder\Projects\Data.project";
        /// </code>
        /// </example>
        public static string ToAbsolutePath(this string path, string applicationPath)
        {
            if (string.IsNullOrEmpty(applicationPath))
            {
                return path;
            }

            if (string.IsNullOrEmpty(path))
            {
                return path;
            }

            // Unlike ToRelativePath, there is no exception guard here: a relative or malformed
            // application path makes the Uri constructor throw.
            Uri baseUri = new Uri(applicationPath);
            Uri fullUri = new Uri(path, UriKind.RelativeOrAbsolute);

            // Resolution follows URI rules, so without a trailing separator on the application
            // path its last segment is replaced: "Projects\Data.project" against "C:\Program
            // Files\Folder" gives "C:\Program Files\Projects\Data.project". An absolute path
            // ignores the base.
            return new Uri(baseUri, fullUri).LocalPath;
        }
    }
}
