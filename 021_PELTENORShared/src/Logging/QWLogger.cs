using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace PELTENOR.Logging
{
    /// <summary>
    /// Writes one line per call to a plain log file of the program (LocalApplicationData\Lorvilor\QW6\Logs\
    /// &lt;process&gt;.log) and to the debug output. Templates take {name} or {0} placeholders.
    /// </summary>
    public class QWLogger
    {
        public static readonly string LogFilePath = Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
            "Lorvilor", "QW6", "Logs", Process.GetCurrentProcess().ProcessName + ".log");

        private static readonly object _fileLock = new object();
        private static readonly Regex _placeholder = new Regex(@"\{([^{}:,]+)([^{}]*)\}");
        private readonly string _name;

        /// <summary>
        /// The callers name the one Boolean in several ways; any of them set makes this a timing
        /// logger, whose ExecutionTimers write their elapsed times.
        /// </summary>
        public QWLogger(Type type, bool useTiming = false, bool logTiming = false, bool swallowExceptions = false,
            bool notConfigureable = false, bool enableTimingLogs = false, bool enableTimingLogging = false,
            bool performanceLogging = false, bool logPerformance = false, bool log4NetOnly = false)
            : this(type.FullName)
        {
            TimingEnabled = useTiming || logTiming || swallowExceptions || notConfigureable || enableTimingLogs
                || enableTimingLogging || performanceLogging || logPerformance || log4NetOnly;
        }

        public QWLogger(string loggerName)
        {
            _name = loggerName;
        }

        public bool TimingEnabled { get; }

        public void LogDebug(string template, params object[] args) => Write("DEBUG", null, template, args);

        public void LogInfo(string template, params object[] args) => Write("INFO", null, template, args);

        public void LogWarning(string template, params object[] args) => Write("WARN", null, template, args);

        public void LogError(string template, params object[] args) => Write("ERROR", null, template, args);

        public void LogError(Exception exception, string template, params object[] args) => Write("ERROR", exception, template, args);

        public void LogFatal(string template, params object[] args) => Write("FATAL", null, template, args);

        private void Write(string level, Exception exception, string template, object[] args)
        {
            var line = $"{DateTime.Now:yyyy-MM-dd HH:mm:ss.fff} [{Environment.CurrentManagedThreadId}] {level} {_name} - {Format(template, args)}";
            if (exception != null)
                line += Environment.NewLine + exception;

            Trace.WriteLine(line);
            lock (_fileLock)
            {
                try
                {
                    Directory.CreateDirectory(Path.GetDirectoryName(LogFilePath));
                    File.AppendAllText(LogFilePath, line + Environment.NewLine);
                }
                catch (IOException) { }
                catch (UnauthorizedAccessException) { }
            }
        }

        private static string Format(string template, object[] args)
        {
            if (template == null || args == null || args.Length == 0)
                return template;

            // As in message templates: {0}-style holes index the arguments only when all holes
            // are numbers; otherwise every hole takes the next argument in order.
            var positional = _placeholder.Matches(template).Cast<Match>().All(m => int.TryParse(m.Groups[1].Value, out _));
            var next = 0;
            return _placeholder.Replace(template, match =>
            {
                var index = positional ? int.Parse(match.Groups[1].Value) : next++;
                return index < args.Length
                    ? string.Format(CultureInfo.InvariantCulture, "{0" + match.Groups[2].Value + "}", args[index])
                    : match.Value;
            });
        }
    }
}
