using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace PELTENOR.LegacyCOM.Interop
{
    public static class LegacyCOMUtils
    {
        private static readonly Logging.QWLogger _logger = new Logging.QWLogger(typeof(LegacyCOMUtils));

        // The calling member's name, for log messages.
        public static string _N([CallerMemberName] string name = "") => name;

        public static DateTime GetLastWriteTimeUtcOrMinValue(string path)
        {
            if (string.IsNullOrWhiteSpace(path) || !File.Exists(path))
            {
                return DateTime.MinValue;
            }
            try
            {
                return File.GetLastWriteTimeUtc(path);
            }
            catch
            {
                return DateTime.MinValue;
            }
        }

        // COM collections are not enumerable in .NET so I use this helper to copy (and convert) them to .NET collections.
        // Note that COM collections need to be explicitly released using Marshal.ReleaseComObject.
        // For some reason this doesn't seem to happen automatically even after destroying the collection (first Add(), then Remove() in a loop didn't release them).
        // THIS HELPER FUNCTION RELEASES THE RCW (Runtime Callable Wrappers) OF THE COLLECTION'S CHILD OBJECTS!
        // https://csharp.today/releasing-com-objects-in-csharp
        public static List<TOut> MapComCollection<TCom, TOut>(IEnumerable<TCom> comCollection, Func<TCom, TOut> mapFunc)
        {
            var resultCollection = new List<TOut>();

            foreach (TCom com in comCollection)
            {
                try
                {
                    resultCollection.Add(mapFunc(com));
                }
                finally
                {
                    SafeReleaseComObject(com);
                }
            }

            return resultCollection;
        }

        // Release (=delete) the COM object
        // https://stackoverflow.com/a/131531/287007
        // https://csharp.today/releasing-com-objects-in-csharp
        // https://learn.microsoft.com/en-us/dotnet/framework/interop/how-to-use-the-primary-interop-assemblies-to-access-office-functionality#rcw_coarsecl
        public static void SafeReleaseComObject(object comObject, string className = "?")
        {
            if (comObject is null)
            {
                return;
            }

            if (Marshal.IsComObject(comObject) == false)
            {
                return;
            }

            try
            {
                Int32 refCount = Marshal.ReleaseComObject(comObject);

                _logger.LogDebug("[{name}], COM object released. '{className}' RCW count: {count}",
                    nameof(SafeReleaseComObject), className, refCount
                );
#if DEBUG
                if (refCount > 1)
                {
                    _logger.LogWarning("Yoy must call 'LegacyCOMUtils.SafeReleaseComObject' repeatedly,"
                        + " until the value of 'refCount' is 0, or calling 'Marshal.ReleaseComObject' until the return value is 0."
                        + " Or the COM object may be released incorrectly and un-collected by unmanaged code.");
                }
#endif
            }
            catch (Exception exc)
            {
                _logger.LogError(exc, "[{name}], {message}. '{className}", nameof(SafeReleaseComObject), exc.Message, className);
            }
        }

        public static void SafeFinalReleaseComObject(object comObject, string className = "?")
        {
            if (comObject is null)
            {
                return;
            }

            if (Marshal.IsComObject(comObject) == false)
            {
                return;
            }

            try
            {
                Int32 refCount = Marshal.FinalReleaseComObject(comObject);

                _logger.LogDebug("[{name}], COM object released. '{className}' RCW count: {count}",
                    nameof(SafeFinalReleaseComObject), className, refCount
                );
            }
            catch (Exception exc)
            {
                _logger.LogError(exc, "[{name}], {message}", nameof(SafeFinalReleaseComObject), exc.Message);
            }
        }
    }
}
