/*
 * Wraps a qwCOMsrvClass instance so callers can read an input resource and write an output
 * resource through it. Each call is timed through _TimingLogger and refused once the wrapper is
 * disposed. A URI counts as a file path unless the text before its first colon is a known protocol
 * prefix, and only file paths are checked on disk before a read. Reads log server exceptions and
 * report failure, while writes log and rethrow. Dispose releases the COM object once.
 */
using static PELTENOR.LegacyCOM.Interop.LegacyCOMUtils;
using QW.Logging;
using QWComSrv60;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

namespace PELTENOR.LegacyCOM.Interop.QWCOMSrv60
{
    public class QWCOMSrvClassWrapper : IDisposable
    {
        private static readonly QWLogger _TimingLogger = new QWLogger(typeof(QWCOMSrvClassWrapper), true);
        private static readonly QWLogger _Logger = new QWLogger(typeof(QWCOMSrvClassWrapper));

 
        /// <summary>
        /// Compared without regard to case, so "opc:" and "OPC:" both count as protocol URIs.
        /// </summary>
        private static readonly HashSet<string> _KnownProtocols = new(StringComparer.OrdinalIgnoreCase)
        {
            "XLS", "DDE", "OPC", "HUB", "TCP", "FIX", "DNA", "DIO", "CON"
        };
        private qwCOMsrvClass _comSrvClass;
        private bool _disposed = false;

        public QWCOMSrvClassWrapper()
        {
            // No COM here: the QWComSrv60 stand-in is made directly (CLSID 78BB7F21-3FD1-46A5-94E2-62E82A9D6DF8).
            _comSrvClass = new qwCOMsrvClass();
            _comSrvClass.Silent = true;
        }

        public static bool IsIOFile(string uri)
        {
            // Anything not recognised as a protocol URI is treated as a file, including null,
            // empty text and a path such as "C:\data\in.txt", whose prefix "C" is not in the set.
            return !IsKnownProtocol(uri);
        }

        public static bool IsKnownProtocol(string uri)
        {
            if (string.IsNullOrWhiteSpace(uri))
                return false;
            var separatorIndex = uri.IndexOf(':');
            // For "DDE:app|topic" the colon is at index 3 and "DDE" is looked up; -1 (no colon) or
            // 0 (leading colon) means there is no prefix, so the result is false.
            if (separatorIndex <= 0)
                return false;
            var protocol = uri.Substring(0, separatorIndex);
            return _KnownProtocols.Contains(protocol);
        }

        public bool TryReadFromInputFile(string inputURI, out string result)
        {
            EnsureNotDisposed();
            result = null;

            string inputResult = null;
            bool success = false;
            new ExecutionTimer(_TimingLogger, "TryReadFromInputFile").Using(_ =>
            {
                // Missing local files fail fast with an empty result without calling the server;
                // protocol URIs skip this check because File.Exists cannot judge them.
                if (IsIOFile(inputURI) && !File.Exists(inputURI))
                {
                    inputResult = string.Empty;
                    success = false;
                    return;
                }
                try
                {
                    // A null reply becomes empty so the Trim after the timed block cannot throw;
                    // success comes from the server's Success flag, not from the returned text.
                    inputResult = _comSrvClass.ReadInputFile(inputURI) ?? string.Empty;
                    success = _comSrvClass.Success;
                }
                catch (Exception ex)
                {
                    _Logger.LogError(ex, "[{name}], Error reading input file: {path}", _N(), inputURI);
                    inputResult = string.Empty;
                    success = false;
                }
            });
            // The captured locals carry the outcome out of the lambda, and callers get an empty
            // string on any failure.
            result = inputResult.Trim();
            return success;
        }

        public bool TryWriteToOutputFile(string outputURI, string content)
        {
            EnsureNotDisposed();

            return new ExecutionTimer(_TimingLogger, "TryWriteToOutputFile").Using(_ =>
            {
                try
                {
                    // content is passed by ref to match the server call; any change the server
                    // makes stays in this local copy and does not reach the caller.
                    _comSrvClass.WriteOutputFile(outputURI, ref content);
                    return _comSrvClass.Success;
                }
                catch (Exception ex)
                {
                    _Logger.LogError(ex, "[{name}], Error writing to output file: {path}", _N(), outputURI);
                    // Unlike the read path, a write failure is not turned into false: the
                    // exception propagates after logging.
                    throw;
                }
            });
        }

        /// <summary>
        /// Both public operations call this first, so a disposed wrapper fails before the now-null
        /// COM field is touched.
        /// </summary>
        private void EnsureNotDisposed()
        {
            if (_disposed)
            {
                _Logger.LogError("[{name}] Attempted to use disposed QWCOMSrvClassWrapper.", _N());
                throw new ObjectDisposedException("QWCOMSrvClassWrapper is already disposed");
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        public void Dispose(bool disposing)
        {
            // Calls after the first do nothing; with disposing false only the flag is set and the
            // COM object is left as it is.
            if (_disposed)
                return;

            if (disposing)
            {
                // Dispose managed resources
                if (_comSrvClass != null)
                {
                    LegacyCOMUtils.SafeFinalReleaseComObject(_comSrvClass, nameof(qwCOMsrvClass));
                }

                _comSrvClass = null;
            }

            _disposed = true;
        }
    }
}
