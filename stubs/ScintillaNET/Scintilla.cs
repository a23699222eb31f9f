// Stands in for ScintillaNET 2.x's Scintilla control (003 ScriptEditor, TextFileEditor): a
// RichTextBox that does the editing itself. Text keeps the line ends it was given (CR LF unless
// the text set had only LF) and holds LF inside; every edit but typing composes the new text, and
// undo/redo replays the recorded changes, because Mono's own RichTextBox undo and inserts mishandle
// line breaks. Lexing and printing are plain: no highlighting, the text printed as it is.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;

namespace ScintillaNET
{
    public enum Lexer { VbScript }

    public enum LineWrappingMode { None, Word }

    public enum StylesCommon { LineNumber }

    /// <summary>The native calls our code makes through a cast of the control.</summary>
    public interface INativeScintilla
    {
        int GetCurrentPos();
        int LineFromPosition(int pos);
        int GetColumn(int pos);
    }

    public class Scintilla : RichTextBox, INativeScintilla, ISupportInitialize
    {
        private string _eol = "\r\n";
        private string _last = "";
        private bool _restoring;
        private FindReplaceDialog _findReplace;
        internal readonly Stack<(int At, string Old, string New)> UndoStack = new Stack<(int, string, string)>();
        internal readonly Stack<(int At, string Old, string New)> RedoStack = new Stack<(int, string, string)>();

        public Scintilla()
        {
            Clipboard = new ClipboardCommands(this);
            UndoRedo = new UndoRedoCommands(this);
            Selection = new SelectionCommands(this);
            Lexing = new LexingSettings(this);
            LineWrapping = new LineWrappingSettings(this);
            Printing = new PrintingCommands(this);
            Styles = new StyleCollection(this);
            Lines = new LineCollection(this);
        }

        public ClipboardCommands Clipboard { get; }
        public UndoRedoCommands UndoRedo { get; }
        public SelectionCommands Selection { get; }
        public LexingSettings Lexing { get; }
        public LineWrappingSettings LineWrapping { get; }
        public PrintingCommands Printing { get; }
        public StyleCollection Styles { get; }
        public MarginCollection Margins { get; } = new MarginCollection();
        public LanguageConfiguration ConfigurationManager { get; } = new LanguageConfiguration();
        public new LineCollection Lines { get; }

        public FindReplaceDialog FindReplace => _findReplace == null || _findReplace.IsDisposed ? _findReplace = new FindReplaceDialog(this) : _findReplace;

        public new string Text
        {
            get => base.Text.Replace("\n", _eol);
            set
            {
                if (value != null && value.Contains("\n"))
                    _eol = value.Contains("\r\n") ? "\r\n" : "\n";
                base.Text = value?.Replace("\r\n", "\n");
            }
        }

        internal string PlainText => base.Text;

        public new void AppendText(string text) => Replace(TextLength, 0, text);

        public void ZoomIn() => Font = new System.Drawing.Font(Font.FontFamily, Font.Size + 1, Font.Style);

        public void ZoomOut() => Font = new System.Drawing.Font(Font.FontFamily, Math.Max(2, Font.Size - 1), Font.Style);

        /// <summary>Puts text in place of [start, start + length) and the caret after it.</summary>
        internal void Replace(int start, int length, string text)
        {
            text = text.Replace("\r\n", "\n");
            base.Text = base.Text.Remove(start, length).Insert(start, text);
            Select(start + text.Length, 0);
            Modified = true;
        }

        internal void ReplaceSelection(string text) => Replace(SelectionStart, SelectionLength, text);

        /// <summary>Changes each line the selection touches and selects them.</summary>
        internal void EditLines(Func<string, string> change)
        {
            string text = base.Text;
            int start = SelectionStart == 0 ? 0 : text.LastIndexOf('\n', SelectionStart - 1) + 1;
            int end = text.IndexOf('\n', SelectionStart + Math.Max(SelectionLength - 1, 0));
            if (end < 0) end = text.Length;
            string lines = string.Join("\n", text.Substring(start, end - start).Split('\n').Select(change));
            Replace(start, end - start, lines);
            Select(start, lines.Length);
        }

        /// <summary>Every change of the text is recorded as the span it replaced, for undo.</summary>
        protected override void OnTextChanged(EventArgs e)
        {
            string now = base.Text;
            if (!_restoring && now != _last)
            {
                int p = 0, s = 0;
                while (p < now.Length && p < _last.Length && now[p] == _last[p]) p++;
                while (s < now.Length - p && s < _last.Length - p && now[now.Length - 1 - s] == _last[_last.Length - 1 - s]) s++;
                UndoStack.Push((p, _last.Substring(p, _last.Length - p - s), now.Substring(p, now.Length - p - s)));
                RedoStack.Clear();
            }
            _last = now;
            base.OnTextChanged(e);
        }

        /// <summary>Takes back the top change of one stack and records its reverse on the other.</summary>
        internal void Revert(Stack<(int At, string Old, string New)> from, Stack<(int At, string Old, string New)> to)
        {
            var change = from.Pop();
            to.Push((change.At, change.New, change.Old));
            _restoring = true;
            try
            {
                base.Text = _last.Remove(change.At, change.New.Length).Insert(change.At, change.Old);
            }
            finally
            {
                _restoring = false;
            }
            Select(change.At + change.Old.Length, 0);
            Modified = true;
        }

        /// <summary>Undo, redo and paste keys go through the control's own edits.</summary>
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            switch (keyData)
            {
                case Keys.Control | Keys.Z: UndoRedo.Undo(); return true;
                case Keys.Control | Keys.Y: UndoRedo.Redo(); return true;
                case Keys.Control | Keys.V: Clipboard.Paste(); return true;
            }
            return base.ProcessCmdKey(ref msg, keyData);
        }

        int INativeScintilla.GetCurrentPos() => SelectionStart;

        int INativeScintilla.LineFromPosition(int pos) => base.Text.Take(pos).Count(c => c == '\n');

        int INativeScintilla.GetColumn(int pos) => pos - (pos == 0 ? 0 : base.Text.LastIndexOf('\n', pos - 1) + 1);

        void ISupportInitialize.BeginInit() { }

        void ISupportInitialize.EndInit() { }

        protected override void Dispose(bool disposing)
        {
            if (disposing) _findReplace?.Dispose();
            base.Dispose(disposing);
        }
    }
}
