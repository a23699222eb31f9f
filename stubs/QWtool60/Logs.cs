// Stands in for QWtool60.MessageLogWriter and QWtool60.ChangeLogWriter of the old engine's QWtool60 COM library:
// they append plain text lines to an application's message log (.QWM) and change log (.QWL), one entry a line,
// the parts of an entry separated by a tab (message log) or by the writer's delimiter (change log).
namespace QWtool60
{
    /// <summary>The log file both writers append to.</summary>
    public abstract class LogWriter
    {
        protected StreamWriter _log;

        public void OpenLog(string fileName)
        {
            CloseLog();
            _log = new StreamWriter(fileName, true);
        }

        public void CloseLog()
        {
            _log?.Dispose();
            _log = null;
        }
    }

    public class MessageLogWriter : LogWriter
    {
        public void WriteMessageHeader(string message, string source, string date, string time) => Write(date, time, source, message);

        public void WriteMessage(string message, string description, string oldValue, string newValue) => Write(Now(), message, description, oldValue, newValue);

        public void WriteMessage2(string message, string description) => Write(Now(), message, description);

        private static string Now() => DateTime.Now.ToString("yyyy-MM-dd\tHH:mm:ss");

        private void Write(params string[] parts) => _log.WriteLine(string.Join("\t", parts));
    }

    public class ChangeLogWriter : LogWriter
    {
        public string delimiter { get; set; } = "\t";

        public void WriteLog(DateTime date, string userName, string application, string version, string operation,
            string objectType, string objectName, string propertyName, string oldValue, string newValue)
            => Write(date.ToString("yyyy-MM-dd HH:mm:ss"), userName, application, version, operation, objectType, objectName, propertyName, oldValue, newValue);

        /// <summary>One line per change, laid out as WriteLog's: its OBJECT as the object type, PROPERTY, OLDVALUE and NEWVALUE.</summary>
        public void LogChange(IEnumerable<IDictionary<string, string>> changes)
        {
            foreach (var change in changes)
                WriteLog(DateTime.Now, Environment.UserName, "", "", "", change["OBJECT"], "", change["PROPERTY"], change["OLDVALUE"], change["NEWVALUE"]);
        }

        private void Write(params string[] parts) => _log.WriteLine(string.Join(delimiter, parts));
    }
}
