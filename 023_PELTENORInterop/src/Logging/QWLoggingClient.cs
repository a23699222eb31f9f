/*
 * Adapts COM logging calls onto a QWLogger created by name. InitializeLogger builds the logger,
 * and every level method forwards its message and string parameters to the matching QWLogger
 * overload. Until InitializeLogger runs, the null-conditional calls make every log method a silent
 * no-op. Calling it again replaces the logger for all later calls on this instance.
 */
using System;
using System.Runtime.InteropServices;

using QW.Logging;

namespace PELTENOR.Interop.Logging
{
    [ComVisible(true)]
    [Guid("A04B46BE-0DB7-4D97-8A06-08811F329A3A")]
    [ClassInterface(ClassInterfaceType.None)]
    public class QWLoggingClient : IQWLoggingClient
    {
        /// <summary>
        /// Held per instance and null until InitializeLogger runs, so each COM object needs its own
        /// initialization.
        /// </summary>
        private QWLogger? _Logger;

        public void InitializeLogger(string loggerName)
        {
            // The name goes to QWLogger as given; this class adds no check of its own.
            _Logger = new QWLogger(loggerName);
        }

        public void LogDebug(string message)
        {
            // Before initialization, the message is dropped with no error and no return value to
            // tell the caller.
            _Logger?.LogDebug(message);
        }

        public void LogDebug(string message, string param1)
        {
            // Parameters are forwarded positionally after the message, and the same pattern holds
            // for every level and overload below.
            _Logger?.LogDebug(message, param1);
        }

        public void LogDebug(string message, string param1, string param2)
        {
            _Logger?.LogDebug(message, param1, param2);
        }

        public void LogDebug(string message, string param1, string param2, string param3)
        {
            _Logger?.LogDebug(message, param1, param2, param3);
        }

        public void LogInfo(string message)
        {
            _Logger?.LogInfo(message);
        }

        public void LogInfo(string message, string param1)
        {
            _Logger?.LogInfo(message, param1);
        }

        public void LogInfo(string message, string param1, string param2)
        {
            _Logger?.LogInfo(message, param1, param2);
        }

        public void LogInfo(string message, string param1, string param2, string param3)
        {
            _Logger?.LogInfo(message, param1, param2, param3);
        }

        public void LogWarning(string message)
        {
            _Logger?.LogWarning(message);
        }

        public void LogWarning(string message, string param1)
        {
            _Logger?.LogWarning(message, param1);
        }

        public void LogWarning(string message, string param1, string param2)
        {
            _Logger?.LogWarning(message, param1, param2);
        }

        public void LogWarning(string message, string param1, string param2, string param3)
        {
            _Logger?.LogWarning(message, param1, param2, param3);
        }

        /// <summary>
        /// The error and fatal overloads accept only strings, so an exception object cannot be
        /// passed from COM through this class.
        /// </summary>
        public void LogError(string message)
        {
            _Logger?.LogError(message);
        }

        public void LogError(string message, string param1)
        {
            _Logger?.LogError(message, param1);
        }

        public void LogError(string message, string param1, string param2)
        {
            _Logger?.LogError(message, param1, param2);
        }

        public void LogError(string message, string param1, string param2, string param3)
        {
            _Logger?.LogError(message, param1, param2, param3);
        }

        public void LogFatal(string message)
        {
            _Logger?.LogFatal(message);
        }

        public void LogFatal(string message, string param1)
        {
            _Logger?.LogFatal(message, param1);
        }

        public void LogFatal(string message, string param1, string param2)
        {
            _Logger?.LogFatal(message, param1, param2);
        }

        public void LogFatal(string message, string param1, string param2, string param3)
        {
            _Logger?.LogFatal(message, param1, param2, param3);
        }
    }
}
