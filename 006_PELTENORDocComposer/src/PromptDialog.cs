/*
 * A small fixed-size dialog that shows the prompt text in a label above a text box. OK and Cancel
 * close it with their DialogResult, and Response returns whatever was typed.
 */
using System.Windows.Forms;

namespace PELTENOR.DocComposer
{
    /// <summary>
    /// Asks the user for the value of a PROMPT token while a document is filled.
    /// </summary>
    public class PromptDialog : Form
    {
        private readonly TextBox _response = new TextBox { Dock = DockStyle.Top };

        public string Response => _response.Text;

        public PromptDialog(string text)
        {
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Dock = DockStyle.Bottom };
            Text = "Prompt";
            ClientSize = new System.Drawing.Size(320, 110);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            // Enter presses OK and Esc presses Cancel; each button's DialogResult closes the modal
            // form with that result.
            AcceptButton = ok;
            CancelButton = cancel;
            Controls.Add(_response);
            Controls.Add(new Label { Text = text, Dock = DockStyle.Top });
            Controls.Add(cancel);
            Controls.Add(ok);
        }
    }
}
