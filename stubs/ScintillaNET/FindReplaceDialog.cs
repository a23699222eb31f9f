// Stands in for ScintillaNET 2.x's find and replace window (Scintilla.FindReplace.ShowFind and
// ShowReplace): a small modeless window that finds, replaces and replaces all in the control's text.
using System;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace ScintillaNET
{
    /// <summary>
    /// Match case is the only search option in this stub; ScintillaNET's own find and replace
    /// dialog also offers whole-word and regular-expression searches.
    /// </summary>
    public class FindReplaceDialog : Form
    {
        private readonly Scintilla _editor;
        private readonly TextBox _find = new TextBox(), _replace = new TextBox();
        private readonly CheckBox _matchCase = new CheckBox { Text = "Match case", AutoSize = true, Location = new Point(90, 62) };
        private readonly Control[] _replaceOnly;

        internal FindReplaceDialog(Scintilla editor)
        {
            _editor = editor;
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            ShowInTaskbar = false;
            ClientSize = new Size(370, 90);
            _find.SetBounds(90, 8, 170, 20);
            _replace.SetBounds(90, 34, 170, 20);
            var replaceLabel = new Label { Text = "Replace with:", AutoSize = true, Location = new Point(8, 37) };
            var findNext = AddButton("Find Next", 8, () => FindNext());
            _replaceOnly = new Control[] { replaceLabel, _replace, AddButton("Replace", 34, ReplaceNext), AddButton("Replace All", 60, ReplaceAll) };
            Controls.AddRange(new Control[] { new Label { Text = "Find what:", AutoSize = true, Location = new Point(8, 11) }, _find, replaceLabel, _replace, _matchCase });
            AcceptButton = findNext;
        }

        public void ShowFind() => Open(false, "Find");

        public void ShowReplace() => Open(true, "Replace");

        private Button AddButton(string text, int top, Action click)
        {
            var button = new Button { Text = text, Bounds = new Rectangle(270, top - 2, 92, 24) };
            button.Click += (s, e) => click();
            Controls.Add(button);
            return button;
        }

        private void Open(bool replace, string title)
        {
            Text = title;
            foreach (var control in _replaceOnly) control.Visible = replace;
            if (_editor.SelectionLength > 0 && !_editor.SelectedText.Contains("\n")) _find.Text = _editor.SelectedText;
            if (!Visible) Show(_editor.FindForm());
            Activate();
            _find.Focus();
            _find.SelectAll();
        }

        private StringComparison Comparison => _matchCase.Checked ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;

        /// <summary>Selects the next match after the selection, going round to the start.</summary>
        private void FindNext()
        {
            string text = _editor.PlainText, what = _find.Text;
            if (what.Length == 0) return;
            int at = text.IndexOf(what, Math.Min(_editor.SelectionStart + _editor.SelectionLength, text.Length), Comparison);
            if (at < 0) at = text.IndexOf(what, Comparison);
            if (at < 0)
            {
                MessageBox.Show(this, $"'{what}' was not found.", Text);
                return;
            }
            _editor.Select(at, what.Length);
            _editor.ScrollToCaret();
        }

        /// <summary>Replaces the selection when it is a match, then finds the next one.</summary>
        private void ReplaceNext()
        {
            if (_find.Text.Length > 0 && string.Equals(_editor.PlainText.Substring(_editor.SelectionStart, _editor.SelectionLength), _find.Text, Comparison))
                _editor.ReplaceSelection(_replace.Text);
            FindNext();
        }

        private void ReplaceAll()
        {
            if (_find.Text.Length == 0) return;
            string text = _editor.PlainText;
            string result = Regex.Replace(text, Regex.Escape(_find.Text), _replace.Text.Replace("$", "$$"),
                (_matchCase.Checked ? RegexOptions.None : RegexOptions.IgnoreCase) | RegexOptions.CultureInvariant);
            if (result != text) _editor.Replace(0, text.Length, result);
        }

        /// <summary>Closing by the user only hides the window, so it keeps its entries.</summary>
        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            if (e.CloseReason == CloseReason.UserClosing)
            {
                e.Cancel = true;
                Hide();
            }
            base.OnFormClosing(e);
        }
    }
}
