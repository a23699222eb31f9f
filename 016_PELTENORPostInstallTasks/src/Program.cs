/*
 * Entry point that decides how to run the fixed task list: not at all, headless, or inside the
 * Main window. With no runnable task it only saves logs. It runs headless when /quiet is given, or
 * when /show is absent and no runnable task needs UI. Otherwise it opens the form. Any exception
 * escaping here is appended to the same log file that SaveLog uses.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace PELTENOR.PostInstallTasks
{
    static class Program
    {
        internal static List<BasePostInstallTask> Tasks;
        /// <summary>
        /// One id per process; IniFileHelper.Backup uses it as a folder name, so all backups from
        /// one run share a folder.
        /// </summary>
        internal static Guid RunGuid = PELTENOR.Shared.Uuid.NewUuidV7();

        [STAThread]
        static void Main()
        {
            // This order is the order in which both the headless loop and the form run the tasks.
            Tasks = new List<BasePostInstallTask> { DBMaintenanceTask.Instance, AccessMigration.AccessToSqliteMigration.Instance, QW5Migration.QW5ToQW6Migration.Instance };
            string[] args = Environment.GetCommandLineArgs();
            // args[0] is the program path, so Length > 1 means at least one real argument. Flags
            // match exactly and case-sensitively.
            bool showAfterMigrate = args.Length > 1 && args.Any(x => x == "/show");
            bool quietMode = args.Length > 1 && args.Any(x => x == "/quiet");
            try
            {
                if (!HasTasksToRun())
                {
                    //Save for audit. Not necessary to be displayed in the UI.
                    Tasks.ForEach(x => x.SaveLog()); //Saving empty logs
                    return;
                }

                //If we are told to run quietly, lets do so.
                if (quietMode || (!showAfterMigrate && !HasUIRequired()))
                {
                    foreach (var task in Tasks.Where(x => x.CanRun()).ToList()) //ToList prevents Collection Modified Exception.
                    {
                        // A UI task is marked successful without running, so later launches skip
                        // it unless its CanTaskRun ignores history.
                        if (task.RequireUI())
                        {
                            task.Log("Task requires UI, we are running in quiet mode. Task will be marked as completed. Skipping...");
                            task.LogSuccess();
                            continue;
                        }

                        try
                        {
                            if (task.Run())
                                task.LogSuccess();
                            else
                                task.LogFailure();
                        }
                        catch (Exception ex)
                        {
                            task.Log("Error running task: " + ex.Message);
                            task.LogFailure();
                        }
                    }
                    Tasks.ForEach(x => x.SaveLog());
                    return;
                }

                Application.EnableVisualStyles();
                Application.SetCompatibleTextRenderingDefault(false);
                Application.Run(new Main(showAfterMigrate));
            }
            catch (Exception ex)
            {
                // The message and stack trace are written straight to the file, because task logs
                // may not have been saved.
                File.AppendAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Lorvilor\\QW6", "QW.PostInstallTasks.log"), "Error occurred: " + Environment.NewLine + ex.Message + Environment.NewLine + ex.StackTrace + Environment.NewLine);
            }
        }

        static bool HasTasksToRun() => Tasks.Any(x => x.CanRun());

        /// <summary>
        /// CanRun results are cached, so these checks cost nothing extra in the loops that follow.
        /// </summary>
        static bool HasUIRequired() => Tasks.Any(x => x.RequireUI() && x.CanRun());
    }
}
