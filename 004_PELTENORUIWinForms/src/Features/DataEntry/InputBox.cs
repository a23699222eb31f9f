/*
 * Modal prompt dialog: callers set the title, label, default text and length cap before showing
 * it, then read Value afterward; the designer wires Enter to OK and Escape to Cancel.
 */
using System.Windows.Forms;

namespace PELTENOR.UI.WinForms.Features.DataEntry
{
    public partial class InputBox : Form
    {
        public string Value => txtInput.Text;

        public InputBox()
        {
            InitializeComponent();
        }

        public void SetTitle(string title)
        {
            Text = title;
        }

        public void SetPrompt(string prompt)
        {
            lblPrompt.Text = prompt;
        }

        public void SetDefaultValue(string defaultValue)
        {
            txtInput.Text = defaultValue;
        }

        public void SetMaxSize(int maxSize)
        {
            txtInput.MaxLength = maxSize;
        }
    }
}
