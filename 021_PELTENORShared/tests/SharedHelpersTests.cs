/*
 * Exercises the shared helpers one small fact per test: the three outcomes of OperationResult,
 * culture-aware number parsing and sanitizing, path checks on invalid input, copy retry onto a
 * locked file, and the layout of a QWLogger error line. The copy test locks a real temp file and
 * releases it from inside the retry callback. The logger test writes to the shared log file at
 * QWLogger.LogFilePath and finds its own line by a random marker.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using PELTENOR.Logging;
using Xunit;

namespace PELTENOR.Shared.Tests
{
    public class SharedHelpersTests
    {
        [Fact]
        public void OperationResult_TellsSuccessNothingToDoAndFailure()
        {
            Assert.True(OperationResult.Ok().Success);

            var nothing = OperationResult.NothingToDo("No alarm triggers to clear.");
            Assert.False(nothing.Success);
            Assert.True(nothing.IsNothingToDo);

            var failed = OperationResult.Fail("Database file does not exist.", "DatabaseNotFound");
            // A fresh failure counts as neither success nor nothing-to-do.
            Assert.False(failed.Success || failed.IsNothingToDo);
            // IsNothingToDo follows FailureCode, so changing the code to "NothingToDo" after
            // creation turns the failure into that outcome.
            failed.FailureCode = "NothingToDo";
            Assert.True(failed.IsNothingToDo);
        }

        [Fact]
        public void TryParseDouble_ReadsCultureFormattedNumbers()
        {
            // In de-DE the dot groups thousands and the comma marks decimals, so "1.234,5" reads
            // as 1234.5.
            Assert.True("1.234,5".TryParseDouble(new CultureInfo("de-DE"), out var german));
            Assert.Equal(1234.5, german);
            // In en-US the comma groups thousands and trailing zeros are dropped, so "5,123.4500"
            // gives 5123.45.
            Assert.True(ParseExtensions.TryConvertToDouble("5,123.4500", CultureInfo.GetCultureInfo("en-US"), out var english));
            Assert.Equal(5123.45, english);
            // With no culture given, the sanitizer still turns "1.234,5" into the invariant string
            // "1234.5".
            Assert.Equal("1234.5", ParseExtensions.SanitizeNumericStringToInvariantCulture("1.234,5"));
        }

        [Fact]
        public void TryParseDouble_FailsOnText()
        {
            Assert.False("n/a".TryParseDouble(CultureInfo.InvariantCulture, out var value));
            // When parsing fails the out value is left at 0.
            Assert.Equal(0, value);
        }

        [Fact]
        public void PathUtils_NetworkPathAndBadPath()
        {
            Assert.True(PathUtils.IsNetworkPath(@"\\server\share\PLANT.QWT"));
            // An embedded NUL character makes the path invalid; both helpers report that through
            // false or null instead of throwing.
            Assert.False(PathUtils.TryGetFullPath("bad\0path", out _));
            Assert.Null(PathUtils.GetDirectoryNameSafe("bad\0path"));
        }

        [Fact]
        public void FileOperations_RetriesCopyOntoLockedFile()
        {
            var source = Path.GetTempFileName();
            var destination = Path.GetTempFileName();
            File.WriteAllText(source, "new");
            var retries = 0;
            // FileShare.None holds the destination exclusively, so the first copy attempt fails.
            using (var lockStream = new FileStream(destination, FileMode.Open, FileAccess.ReadWrite, FileShare.None))
            {
                // The callback gets the exception and the retry count; releasing the lock inside
                // it lets the following attempt succeed, and the test expects it to run exactly
                // once.
                var operations = new FileOperations(onLaterFailedRetryAttempt: (ex, retryCount) =>
                {
                    retries = retryCount;
                    lockStream.Dispose();
                });
                operations.CopyFileWithRetry(source, destination);
            }

            Assert.Equal(1, retries);
            Assert.Equal("new", File.ReadAllText(destination));
            File.Delete(source);
            File.Delete(destination);
        }

        [Fact]
        public void QWLogger_WritesTemplatedLineWithException()
        {
            var marker = Guid.NewGuid().ToString("N");
            // The template's placeholders are filled in order by the trailing arguments, here the
            // marker and 5; the random marker makes the line unique in a log file that other runs
            // also write to.
            new QW.Logging.QWLogger(typeof(SharedHelpersTests)).LogError(new InvalidOperationException("boom"), "[{name}] failed {code}", marker, 5);

            // The exception's type and message are expected on the line directly after the message
            // line.
            var lines = File.ReadAllLines(QWLogger.LogFilePath);
            var index = Array.FindIndex(lines, line => line.EndsWith($"ERROR PELTENOR.Shared.Tests.SharedHelpersTests - [{marker}] failed 5"));
            Assert.True(index >= 0);
            Assert.Contains("System.InvalidOperationException: boom", lines[index + 1]);
        }
    }
}
