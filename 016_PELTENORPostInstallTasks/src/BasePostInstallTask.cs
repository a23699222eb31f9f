/*
 * Base class for post-install steps. Subclasses supply Run and RequireUI; this class adds logging
 * and a per-task history in an INI file, keyed by the concrete type name. Log buffers timestamped
 * messages and also shows them in an optional TextBox. SaveLog appends the buffer to a shared log
 * file. CanRun asks CanTaskRun once and caches the answer. By default a task stays runnable until
 * LogSuccess writes "True" for it; LogFailure writes "False", which leaves it runnable.
 */
using PELTENOR.Shared;
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace PELTENOR.PostInstallTasks
{
    public abstract class BasePostInstallTask
    {
        /// <summary>
        /// Null until CanRun first evaluates, so a task's eligibility is fixed for the process even
        /// after LogSuccess updates the history.
        /// </summary>
        private bool? canrun;
        private readonly IniFileHelper taskHistory;
        private TextBox taskLog;

        private StringBuilder sbTaskLog;

        public BasePostInstallTask()
        {
            taskHistory = new IniFileHelper(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Lorvilor\\QW6\\QW.PostInstallTasks.IQW"));
            sbTaskLog = new StringBuilder();
        }

        public void SetUILogger(TextBox log) => taskLog = log;
        public void Log(string message)
        {
            sbTaskLog.AppendLine($"[{DateTime.Now}] {GetType().Name} - {message}");
            // The null-conditional lets a task log before SetUILogger is called; the message then
            // goes only to the buffer.
            taskLog?.AppendText($"[{DateTime.Now}] {GetType().Name} - {message}{Environment.NewLine}");
        }

        public void SaveLog()
        {
            // Avoids touching the log file when this task logged nothing.
            if (sbTaskLog.Length == 0)
                return;

            File.AppendAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Lorvilor\\QW6", "QW.PostInstallTasks.log"), sbTaskLog.AppendLine().ToString());
        }

        public abstract bool Run();
        public abstract bool RequireUI();

        public Form TaskForm => taskLog?.FindForm();

        public bool CanRun()
        {
            if (canrun.HasValue)
                return canrun.Value;

            try
            {
                canrun = CanTaskRun();
            }
            catch (Exception ex)
            {
                // An exception from CanTaskRun counts as "cannot run", and that false is cached
                // like any other answer.
                Log("Error checking if task can run: " + ex.Message);
                canrun = false;
            }

            return canrun.Value;
        }

        /// <summary>
        /// A missing file or key reads as empty, which is not "True", so a task that has never
        /// recorded success is runnable.
        /// </summary>
        public virtual bool CanTaskRun() => !taskHistory.ReadValue("TASKS", GetType().Name).Equals("True", StringComparison.InvariantCultureIgnoreCase);

        public void LogSuccess()
        {
            taskHistory.WriteValue("TASKS", GetType().Name, "True");
            taskHistory.WriteValue("TASKS", GetType().Name + "Date", DateTime.Now.ToString());
        }

        public void LogFailure()
        {
            taskHistory.WriteValue("TASKS", GetType().Name, "False");
            taskHistory.WriteValue("TASKS", GetType().Name + "Date", DateTime.Now.ToString());
        }
    }
}
