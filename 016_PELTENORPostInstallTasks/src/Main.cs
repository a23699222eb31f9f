/*
 * Window that runs the post-install tasks once it is first shown, streaming their logs into the
 * text box. Main_Shown runs each eligible task from Program.Tasks in list order, records success
 * or failure, and then saves every task's log. Unless told to stay open, it starts two timers
 * together: a 5-second one that closes the form and a 1-second one that counts the label down.
 */
using System;
using System.Windows.Forms;

namespace PELTENOR.PostInstallTasks
{
    public partial class Main : Form
    {
        private int _waitTime = 5;
        bool _showAfterMigrate;
        public Main(bool showAfterMigrate)
        {
            _showAfterMigrate = showAfterMigrate;
            InitializeComponent();
        }

        private void Main_Shown(object sender, EventArgs e)
        {
            txtTasks.AppendText($"[{DateTime.Now}] {GetType().Name} - Starting post install tasks {Environment.NewLine}");

            // This runs on the UI thread, so the window stays unresponsive until every task
            // finishes.
            foreach (var task in Program.Tasks)
            {
                if (!task.CanRun())
                    continue;

                try
                {
                    task.SetUILogger(txtTasks);

                    if (task.Run())
                        task.LogSuccess();
                    else
                        task.LogFailure();
                }
                catch (Exception ex)
                {
                    // A thrown exception is recorded the same way as Run returning false.
                    task.Log("Error running task: " + ex.Message);
                    task.LogFailure();
                }
            }

            Program.Tasks.ForEach(x => x.SaveLog());

            txtTasks.AppendText($"[{DateTime.Now}] {GetType().Name} - Completed post install tasks {Environment.NewLine}");

            if (!_showAfterMigrate)
            {
                lblClosing.Visible = true;
                countDown.Enabled = true;
                waitTimer.Enabled = true;

            }
        }

        private void waitTimer_Tick(object sender, EventArgs e)
        {
            waitTimer.Enabled = false;
            Close();
        }

        private void countDown_Tick(object sender, EventArgs e)
        {
            countDown.Enabled = false;

            // Starting from 5, the ticks show 4, 3, 2 and 1; the fifth tick reaches 0 and stops,
            // around when waitTimer closes the form.
            _waitTime--;

            if (_waitTime == 0)
                return;

            lblClosing.Text = $"(This window will close itself in {_waitTime} seconds)";

            countDown.Enabled = true;
        }
    }
}
