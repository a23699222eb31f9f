using System;
using System.Drawing;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI.Controls
{
    public class AutoSizingTextBox : TextBox
    {
        public event EventHandler<AutoSizeHeightChangedEventArgs> AutoSizeHeightChanged;

        public AutoSizingTextBox()
        {
            // Multiline lets Height be set freely and makes GetLineFromCharIndex count wrapped and
            // explicit lines.
            this.Multiline = true;
            ScrollBars = ScrollBars.None;
        }

        #region Public Event Handlers

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            AutoSizeHeight();
            this.Invalidate();
        }

        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            AutoSizeHeight();
            this.Invalidate();
        }

        #endregion

        private const int WM_PAINT = 0x000F;
        private const int WM_PRINTCLIENT = 0x0318;

        [System.Runtime.InteropServices.DllImport("user32.dll")]
        private static extern IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam);


        /// <summary>
        /// Runs after the native paint so the white fill lands on top of what the edit control
        /// drew. It is redone on every WM_PAINT/WM_PRINTCLIENT.
        /// </summary>
        protected override void WndProc(ref Message m)
        {
            base.WndProc(ref m);

            if (m.Msg != WM_PAINT && m.Msg != WM_PRINTCLIENT) return;

            using (var g = Graphics.FromHwnd(this.Handle))
                EnsureOnlyTextHasBackground(g);
        }

        /// <summary>
        /// Paints white around the text of this TextBox: the gaps between lines, the area
        /// below the last line, and the areas left and right of each line's text.
        /// </summary>
        private void EnsureOnlyTextHasBackground(Graphics g)
        {
            // Area to cover: whole client area.
            var rc = this.ClientRectangle;
            if (rc.Width <= 0 || rc.Height <= 0) return;

            // Horizontal bounds of this control’s client area (local coords).
            int rowLeft = rc.Left;
            int rowRight = rc.Right;
            int rowWidth = Math.Max(0, rowRight - rowLeft);

            // If there’s no text, nothing to do.
            if (this.TextLength == 0) return;

            // We walk lines from the first visible to the last visible.
            int len = this.TextLength;
            // Index of the character at the top-left corner, taken as where the first visible line
            // starts.
            int firstVisibleIdx = Math.Max(0, this.GetCharIndexFromPosition(new Point(0, 0)));

            // Flags: honor RTL and use dotted overhangs? We want exact glyph bounds, so
            // we won't allow glyph overhang. Control RTL base direction to match the control.
            TextFormatFlags flags = TextFormatFlags.TextBoxControl | TextFormatFlags.NoPadding;
            if (this.RightToLeft == RightToLeft.Yes)
                flags |= TextFormatFlags.RightToLeft;

            using (var whiteBrush = new SolidBrush(Color.White))
            {
                // Everything above this y is already painted. Gaps between lines are filled from
                // here down to the next line's top.
                int lastFilledBottom = rc.Top; // keep track to avoid double fills

                int ix = firstVisibleIdx;
                while (ix < len)
                {
                    // Find the top Y of the current line by asking the char at index.
                    Point p = this.GetPositionFromCharIndex(ix);
                    int lineTop = p.Y;

                    // If this line starts below the visible area, stop.
                    if (lineTop >= rc.Bottom) break;

                    // If this line starts below what we've already filled, fill any gap above.
                    if (lineTop > lastFilledBottom)
                    {
                        var gap = new Rectangle(rowLeft, lastFilledBottom, rowWidth, Math.Min(rc.Bottom, lineTop) - lastFilledBottom);
                        g.FillRectangle(whiteBrush, gap);
                    }

                    // Expand to the end of this line (all chars sharing same y)
                    int lineEnd = ix;
                    // Finds the last index whose Y equals lineTop. It steps 8 characters at a
                    // time, then narrows by binary search. Example: chars 0..12 on one row; probe
                    // 8 matches, probe 16 does not, and the search on lo=8, hi=16 ends at lo=12.
                    while (lineEnd < len)
                    {
                        int probe = Math.Min(len - 1, lineEnd + 8); // a little lookahead for speed
                        if (this.GetPositionFromCharIndex(probe).Y != lineTop)
                        {
                            // Binary search exact end column on the line
                            int lo = lineEnd, hi = probe;
                            while (hi - lo > 1)
                            {
                                int mid = (lo + hi) / 2;
                                if (this.GetPositionFromCharIndex(mid).Y == lineTop)
                                    lo = mid;
                                else
                                    hi = mid;
                            }
                            lineEnd = lo;
                            break;
                        }
                        // step forward a chunk
                        lineEnd = probe;
                        // Reached the last character while still on this row: the whole rest of
                        // the text is on one line.
                        if (lineEnd >= len - 1) break;
                    }

                    // Now we have [ix .. lineEnd] on this visual line.
                    // Determine the line bottom by measuring the next char if it exists; else use font height.
                    int lineBottom;
                    // When lineEnd is the last character, nextIdx equals lineEnd and the height
                    // falls back to the font height.
                    int nextIdx = Math.Min(len - 1, lineEnd + 1);
                    if (nextIdx > lineEnd)
                        lineBottom = this.GetPositionFromCharIndex(nextIdx).Y;
                    else
                        lineBottom = lineTop + Math.Max(this.Font.Height, 1);

                    // Clamp to control bounds
                    int rowHeight = Math.Min(Math.Max(1, lineBottom - lineTop), rc.Bottom - lineTop);

                    // Measure left-most and right-most glyphs on this line
                    int leftX = p.X;                 // x of first char in line
                    // Right edge of the last character on the row. The left and right tails are
                    // measured from the first and last character positions; right to left, either
                    // may be the outer one, so the outer edges of both are taken.
                    int rightX = GetCharRightX(g, lineEnd, lineTop, flags);
                    if (this.RightToLeft == RightToLeft.Yes)
                    {
                        leftX = Math.Min(leftX, this.GetPositionFromCharIndex(lineEnd).X);
                        rightX = Math.Max(rightX, p.X + TextRenderer.MeasureText(g, this.Text[ix].ToString(), this.Font, new Size(int.MaxValue, int.MaxValue), flags).Width);
                    }

                    // Nudge by 1 px to avoid trailing AA artifacts
                    rightX = rightX + 1;

                    // Fill the areas left and right of the text on this line band
                    var leftTail = new Rectangle(rowLeft, lineTop, Math.Max(0, leftX - rowLeft), rowHeight);
                    if (leftTail.Width > 0)
                        g.FillRectangle(whiteBrush, leftTail);

                    var rightTail = new Rectangle(Math.Min(rowRight, rightX), lineTop, Math.Max(0, rowRight - rightX), rowHeight);
                    if (rightTail.Width > 0)
                        g.FillRectangle(whiteBrush, rightTail);

                    // A row is taken as filled once its text and both tails are painted; only the
                    // gap above the next row is left.
                    lastFilledBottom = lineTop + rowHeight;

                    // Advance to next line start: move from lineEnd to the next line’s start.
                    // We keep walking until the Y changes again or we've passed lineEnd.
                    ix = lineEnd + 1;
                    if (ix < len)
                    {
                        int nextY = this.GetPositionFromCharIndex(ix).Y;
                        if (nextY == lineTop)
                        {
                            // same line continues (e.g., last char processed left us on same Y)
                            // increase ix to find the start of the next distinct Y
                            ix++;
                        }
                    }
                }

                // Fill remainder below last line if needed
                if (lastFilledBottom < rc.Bottom)
                {
                    // Covers everything below the last visible row, or all of it when no row was
                    // reached.
                    var gap = new Rectangle(rowLeft, lastFilledBottom, rowWidth, rc.Bottom - lastFilledBottom);
                    g.FillRectangle(whiteBrush, gap);
                }
            }
        }

        /// <summary>
        /// Returns the x coordinate immediately AFTER the glyph for the character at 'index'.
        /// If the glyph is a newline/CR, returns the same X as its start.
        /// </summary>
        private int GetCharRightX(Graphics g, int index, int rowTop, TextFormatFlags flags)
        {
            if (index < 0 || index >= this.TextLength)
                return this.ClientRectangle.Left;

            // Start position of this character
            Point start = this.GetPositionFromCharIndex(index);

            // If the next index is on the same Y, that's the right edge of this glyph
            int next = Math.Min(this.TextLength - 1, index + 1);
            // Next is clamped to the last index, so for the final character next equals index and
            // the width has to be measured instead.
            if (next > index)
            {
                Point nextStart = this.GetPositionFromCharIndex(next);
                if (nextStart.Y == rowTop)
                    return nextStart.X;
            }

            // If we're at a line end (newline) or padded content, fall back to measuring the glyph
            // NOTE: NoPadding + TextBoxControl flags keep measurement focused on pure glyph advance.
            char ch = this.Text[index];
            // A trailing CR or LF has no visible width, so the row's text ends at its start X.
            if (ch == '\r' || ch == '\n')
                return start.X;

            // Measure single char. MeasureText returns an ink-ish width; with NoPadding it’s good enough here.
            var sz = TextRenderer.MeasureText(g, ch.ToString(), this.Font, new Size(int.MaxValue, int.MaxValue), flags | TextFormatFlags.NoPadding);
            return start.X + sz.Width;
        }

        private void AutoSizeHeight()
        {
            // Text.Length is one past the last index and gives the line of the caret-after-end
            // position, so a trailing newline counts as a line. Example: 3 lines with Font.Height
            // 15 and no padding give 45 plus the border height.
            var lineCount = GetLineFromCharIndex(this.Text.Length) + 1;
            var fontHeight = Font.Height;
            var newHeight = (lineCount * fontHeight) + Padding.Top + Padding.Bottom + (Height - ClientSize.Height);

            var oldHeight = Height;
            Height = newHeight;

            // Raised on every text or font change, even when the height stays the same.
            AutoSizeHeightChanged?.Invoke(this, new AutoSizeHeightChangedEventArgs(newHeight, oldHeight));
        }
    }

    public class AutoSizeHeightChangedEventArgs : EventArgs
    {
        public int NewHeight { get; }

        public int OldHeight { get; }

        public AutoSizeHeightChangedEventArgs(int newHeight, int oldHeight)
        {
            NewHeight = newHeight;
            OldHeight = oldHeight;
        }
    }
}
