using System.Drawing;
using System.Windows.Forms;

namespace PELTENOR.Tools.Support.Application
{
    /// <summary>
    /// The support window of one application (opened from the admin program's application editor):
    /// it names the application and its file.
    /// </summary>
    public class AppSupportActionsDialog : Form
    {
        public AppSupportActionsDialog(string applicationFileName, string applicationName)
        {
            ApplicationFileName = applicationFileName;
            Text = "Support Actions - " + applicationName;
            StartPosition = FormStartPosition.CenterParent;
            Size = new Size(520, 160);
            var close = new Button { Text = "Close", DialogResult = DialogResult.Cancel, Dock = DockStyle.Bottom };
            Controls.Add(new Label { Text = applicationName + "\r\n" + applicationFileName, Dock = DockStyle.Fill, Padding = new Padding(8) });
            Controls.Add(close);
            CancelButton = close;
        }

        public string ApplicationFileName { get; }
    }
}
