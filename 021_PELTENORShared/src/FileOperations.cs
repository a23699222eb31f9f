using System;
using System.IO;
using System.Threading;
using Polly;
using Polly.Wrap;

namespace PELTENOR.Shared
{
    /// <summary>
    /// File copies and deletes that are retried: network errors five times after 2, 4, 8, 16 and
    /// 32 seconds, other IO errors (a locked file among them) three times at once. Each retry is
    /// reported to the given callback.
    /// </summary>
    public class FileOperations
    {
        private readonly PolicyWrap _policyWrap;

        public FileOperations(Action<Exception, TimeSpan, int> onLaterFailedAttempt = null, Action<Exception, int> onLaterFailedRetryAttempt = null)
        {
            var networkPolicy = Policy.Handle<IOException>(IsNetworkError)
                .WaitAndRetry(5, retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
                    (exception, timeSpan, retryCount, context) => onLaterFailedAttempt?.Invoke(exception, timeSpan, retryCount));

            var generalIOPolicy = Policy.Handle<IOException>(ex => !IsNetworkError(ex))
                .Retry(3, (exception, retryCount) => onLaterFailedRetryAttempt?.Invoke(exception, retryCount));

            _policyWrap = Policy.Wrap(networkPolicy, generalIOPolicy);
        }

        private static bool IsNetworkError(IOException ex)
            => ex.Message.IndexOf("network", StringComparison.OrdinalIgnoreCase) >= 0 || ex.InnerException is System.Net.WebException;

        public void CopyFileWithRetry(string sourcePath, string destinationPath)
        {
            _policyWrap.Execute(() => File.Copy(sourcePath, destinationPath, true));
        }

        /// <summary>
        /// Deletes the file if it exists, clearing read-only first; waitBeforeDelete gives a
        /// closing writer 100 ms to let go of it.
        /// </summary>
        public void DeleteFileWithRetry(string filePath, bool waitBeforeDelete = true)
        {
            _policyWrap.Execute(() =>
            {
                if (!File.Exists(filePath))
                    return;

                if (waitBeforeDelete)
                    Thread.Sleep(100);

                File.SetAttributes(filePath, FileAttributes.Normal);
                File.Delete(filePath);
            });
        }
    }
}
