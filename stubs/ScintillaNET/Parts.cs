// Stands in for the parts of ScintillaNET 2.x's Scintilla control that our code reaches through its
// properties (Clipboard, UndoRedo, Selection, Lexing, LineWrapping, Printing, Margins, Styles,
// Lines, ConfigurationManager). Editing work is done on the control's text; lexer settings, margins
// and the language are kept as set, without highlighting; printing prints the plain text.
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace ScintillaNET
{
    public class ClipboardCommands
    {
        private readonly Scintilla _owner;
        internal ClipboardCommands(Scintilla owner) => _owner = owner;

        public bool CanCut => _owner.SelectionLength > 0 && !_owner.ReadOnly;
        public bool CanCopy => _owner.SelectionLength > 0;
        public bool CanPaste => !_owner.ReadOnly && System.Windows.Forms.Clipboard.ContainsText();

        public void Cut()
        {
            if (!CanCut) return;
            Copy();
            _owner.ReplaceSelection("");
        }

        public void Copy()
        {
            if (CanCopy) System.Windows.Forms.Clipboard.SetText(_owner.SelectedText);
        }

        public void Paste()
        {
            if (CanPaste) _owner.ReplaceSelection(System.Windows.Forms.Clipboard.GetText());
        }
    }

    public class UndoRedoCommands
    {
        private readonly Scintilla _owner;
        internal UndoRedoCommands(Scintilla owner) => _owner = owner;

        public bool CanUndo => _owner.UndoStack.Count > 0;
        public bool CanRedo => _owner.RedoStack.Count > 0;

        public void Undo()
        {
            if (CanUndo) _owner.Revert(_owner.UndoStack, _owner.RedoStack);
        }

        public void Redo()
        {
            if (CanRedo) _owner.Revert(_owner.RedoStack, _owner.UndoStack);
        }
    }

    public class SelectionCommands
    {
        private readonly Scintilla _owner;
        internal SelectionCommands(Scintilla owner) => _owner = owner;

        /// <summary>Deletes the selection, or the character after the caret when nothing is selected.</summary>
        public void Clear()
        {
            if (_owner.SelectionLength > 0) _owner.ReplaceSelection("");
            else if (_owner.SelectionStart < _owner.TextLength) _owner.Replace(_owner.SelectionStart, 1, "");
        }

        public void SelectAll() => _owner.SelectAll();
    }

    public class LexingSettings
    {
        private readonly Scintilla _owner;
        internal LexingSettings(Scintilla owner) => _owner = owner;

        public Lexer Lexer { get; set; }
        public string LexerName { get; set; }
        public string LineCommentPrefix { get; set; }
        public string StreamCommentPrefix { get; set; }
        public string StreamCommentSufix { get; set; }

        public void LineComment() => _owner.EditLines(line => LineCommentPrefix + line);

        public void LineUncomment() => _owner.EditLines(Uncomment);

        public void ToggleLineComment() => _owner.EditLines(line => Uncomment(line) == line ? LineCommentPrefix + line : Uncomment(line));

        /// <summary>Removes the prefix where it is the first thing on the line after blanks.</summary>
        private string Uncomment(string line)
        {
            int indent = line.Length - line.TrimStart().Length;
            return string.Compare(line, indent, LineCommentPrefix, 0, LineCommentPrefix.Length, StringComparison.Ordinal) == 0 ? line.Remove(indent, LineCommentPrefix.Length) : line;
        }
    }

    public class LineWrappingSettings
    {
        private readonly Scintilla _owner;
        internal LineWrappingSettings(Scintilla owner) => _owner = owner;

        public LineWrappingMode Mode
        {
            get => _owner.WordWrap ? LineWrappingMode.Word : LineWrappingMode.None;
            set => _owner.WordWrap = value != LineWrappingMode.None;
        }
    }

    public class PrintingCommands
    {
        private readonly Scintilla _owner;
        private readonly PrintDocument _document = new PrintDocument();
        private int _line;

        internal PrintingCommands(Scintilla owner)
        {
            _owner = owner;
            _document.BeginPrint += (s, e) => _line = 0;
            _document.PrintPage += PrintPage;
        }

        public void Print() => _document.Print();

        public DialogResult ShowPageSetupDialog(IWin32Window owner)
        {
            using (var dialog = new PageSetupDialog { Document = _document })
                return dialog.ShowDialog(owner);
        }

        /// <summary>One text line per printed line, as many as fit the margins of each page.</summary>
        private void PrintPage(object sender, PrintPageEventArgs e)
        {
            // Draws the bare text in the control's font, with long lines left unwrapped, while
            // ScintillaNET prints the styled text through Scintilla's own page formatting.
            string[] lines = _owner.PlainText.Split('\n');
            float height = _owner.Font.GetHeight(e.Graphics), y = e.MarginBounds.Top;
            for (; _line < lines.Length && y + height <= e.MarginBounds.Bottom; _line++, y += height)
                e.Graphics.DrawString(lines[_line], _owner.Font, Brushes.Black, e.MarginBounds.Left, y);
            e.HasMorePages = _line < lines.Length;
        }
    }

    public class Margin
    {
        /// <summary>
        /// Width is only stored here and no margin is drawn, unlike Scintilla, where a margin's
        /// width widens the strip beside the text.
        /// </summary>
        public int Width { get; set; }
    }

    public class MarginCollection
    {
        /// <summary>
        /// Only three margins exist in this stub, so indexes 3 and 4 throw, while Scintilla has
        /// five margins, numbered 0 to 4.
        /// </summary>
        private readonly Margin[] _margins = { new Margin(), new Margin(), new Margin() };

        public Margin this[int index] => _margins[index];
        public Margin Margin0 => _margins[0];
        public Margin Margin2 => _margins[2];
    }

    public class Style
    {
        private readonly Scintilla _owner;
        internal Style(Scintilla owner) => _owner = owner;

        /// <summary>Every style draws in the control's font.</summary>
        public Font Font => _owner.Font;
    }

    public class StyleCollection
    {
        private readonly Style _style;
        internal StyleCollection(Scintilla owner) => _style = new Style(owner);

        /// <summary>
        /// Every style index returns the same Style, whose font is the control's own and can't be
        /// set, unlike ScintillaNET, where each style keeps a font of its own that can be changed.
        /// </summary>
        public Style this[StylesCommon style] => _style;
    }

    public class LineCollection
    {
        private readonly Scintilla _owner;
        internal LineCollection(Scintilla owner) => _owner = owner;

        /// <summary>Lines as Scintilla counts them: one more than the line breaks, so never 0.</summary>
        public int Count => _owner.PlainText.Split('\n').Length;
    }

    public class LanguageConfiguration
    {
        public string Language { get; set; }
    }
}
