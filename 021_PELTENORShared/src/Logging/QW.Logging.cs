using System;
using PELTENOR.Logging;

namespace QW.Logging
{
    /// <summary>
    /// The names under QW.Logging (VB parts, 005, 011, 018, 023); the work is done by PELTENOR.Logging.
    /// </summary>
    public class QWLogger : PELTENOR.Logging.QWLogger
    {
        public QWLogger(Type type, bool useTiming = false, bool logTiming = false, bool swallowExceptions = false,
            bool notConfigureable = false, bool enableTimingLogs = false, bool enableTimingLogging = false,
            bool performanceLogging = false, bool logPerformance = false, bool log4NetOnly = false)
            : base(type, useTiming, logTiming, swallowExceptions, notConfigureable, enableTimingLogs,
                enableTimingLogging, performanceLogging, logPerformance, log4NetOnly) { }

        public QWLogger(string loggerName) : base(loggerName) { }

        /// <summary>
        /// Runs the block under a timer named name; its elapsed time is the summary.
        /// </summary>
        public void LogBlockWithSummary(string name, Action<ExecutionTimer> action)
        {
            new ExecutionTimer(this, name).Using(action);
        }
    }

    public class ExecutionTimer : ExecutionTimerBase<ExecutionTimer>
    {
        public ExecutionTimer() : base(null, null) { }

        public ExecutionTimer(PELTENOR.Logging.QWLogger logger, string name = "") : base(logger, name) { }
    }

    public static class LogHelper
    {
        private static readonly QWLogger _timingLogger = new QWLogger(typeof(LogHelper), true);

        public static ExecutionTimer DebugBeginTimer(string name) => new ExecutionTimer(_timingLogger, name);

        public static void DebugEndTimer(ExecutionTimer timer) => timer?.Dispose();
    }
}
