/*
 * A fixed-size dialog, centred on its parent, asks whether to migrate the older installation's
 * settings and files, and closes with Yes or No as its result.
 */
using System.Drawing;
using System.Windows.Forms;

namespace PELTENOR.PostInstallTasks.QW5Migration
{
    /// <summary>
    /// Asks whether the QW5 settings and files are to be carried into QW6: Yes migrates, No leaves them.
    /// </summary>
    public class QW5MigrationDialog : Form
    {
        public QW5MigrationDialog()
        {
            Text = "Quality Window 5 Migration";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = false;
            ClientSize = new Size(440, 130);
            var yes = new Button { Text = "Yes", DialogResult = DialogResult.Yes, Location = new Point(254, 92) };
            var no = new Button { Text = "No", DialogResult = DialogResult.No, Location = new Point(344, 92) };
            Controls.Add(new Label { Location = new Point(12, 12), Size = new Size(416, 72), Text = "A Quality Window 5 installation was found on this computer.\r\n\r\nMigrate its shared folder settings, recently opened files, rules, statistics and script files to Quality Window 6?" });
            Controls.AddRange(new Control[] { yes, no });
            // Enter presses Yes and Escape presses No. Each button's DialogResult closes a modal
            // showing with that value.
            AcceptButton = yes;
            CancelButton = no;
        }
    }
}
