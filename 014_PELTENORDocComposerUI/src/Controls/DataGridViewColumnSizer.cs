using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using PELTENOR.Logging;


namespace PELTENOR.DocComposer.UI.Controls
{
    /// <summary>
    /// Sizes a grid's columns from the ColumnSizeSpec in each column's Tag. With automatic
    /// recalculation on, it re-applies on resize, column add, scroll and row-header width change.
    /// </summary>
    public class DataGridViewColumnSizer : IDisposable
    {
        /// <summary>
        /// パフォーマンス計測用のロガー
        /// </summary>
        static readonly QWLogger _timingLogger = new QWLogger(typeof(DataGridViewColumnSizer), true);

        static readonly QWLogger _logger = new QWLogger(typeof(DataGridViewColumnSizer));

        bool _disposed;
        EventHandler _sizeChangedHandler;
        DataGridViewColumnEventHandler _columnAddedHandler;
        ScrollEventHandler _scrollHandler;
        EventHandler _rowHeadersWidthChangedHandler;
        DataGridView _grid;


        public DataGridViewColumnSizer(DataGridView grid)
        {
            _grid = grid ?? throw new ArgumentNullException(nameof(grid));
        }


        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }


        /// <summary>
        /// StopAutoRecalculate dereferences _grid, so it must run before _grid is nulled. After
        /// disposal, _grid is null and every public member that touches it throws.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (_disposed) return;

            if (disposing)
            {
                // Unsubscribe handlers
                StopAutoRecalculate();

                // Clear references
                _grid = null;
            }

            _disposed = true;
        }



        /// <summary>
        /// Applies a custom sizing scheme to the grid's columns. where specs takes all columns in an ordered manner
        /// Percentages should be parroted (and normalized if they dont add up to 100) with fill columns taking the remainder.
        /// Falls back to DataGridViewAutoSizeColumnsMode.Fill if all columns are set to Fill.
        /// </summary>
        public void ApplyColumnSizing(int minColumnWidth = 5)
        {
            // Runs under the timing logger. The bool result only satisfies the generic call and is
            // discarded.
            new ExecutionTimer(_timingLogger, nameof(ApplyColumnSizing)).Using<bool>(timer =>
            {
                ApplyColumnSizingInternal(minColumnWidth);
                return true;
            });
        }


        /// <summary>
        /// Columns without a ColumnSizeSpec Tag count as Fill. Percentage columns get their share
        /// of the usable width. Fill columns split whatever is left.
        /// </summary>
        void ApplyColumnSizingInternal(int minColumnWidth)
        {
            // Build spec list: prefer Tag ColumnSizeSpec, fallback to Fill 100%
            var specs = new List<ColumnSizeSpec>();
            var colLookup = new Dictionary<int, DataGridViewColumn>();
            foreach (DataGridViewColumn col in _grid.Columns)
            {
                colLookup[col.Index] = col;
                if (col.Tag is ColumnSizeSpec spec)
                {
                    // Ensure Spec refers to this column index (in case of index changes)
                    if (spec.ColumnIndex != col.Index)
                        spec = new ColumnSizeSpec(col.Index, spec.Mode, spec.Percentage);
                    specs.Add(spec);
                }
                else
                {
                    specs.Add(new ColumnSizeSpec(col.Index, ColumnSizeMode.Fill, 100));
                }
            }

            // Fallback when all specs are Fill: let the grid distribute evenly
            bool allFill = specs.All(s => s.Mode == ColumnSizeMode.Fill);
            // This is also true when the grid has no columns, because All on an empty list is
            // true.
            if (allFill)
            {
                _grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
                // Make sure each column is allowed to fill and has a sane minimum
                foreach (var spec in specs)
                {
                    var col = colLookup[spec.ColumnIndex];
                    col.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                    // Untagged and Fill columns all weigh the same, so the grid splits the width
                    // evenly.
                    col.FillWeight = 1f; // equal weighting
                    col.MinimumWidth = minColumnWidth;
                }
                return;
            }

            // Column width sizer
            _grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None;

            foreach (DataGridViewColumn col in _grid.Columns)
            {
                col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
                col.MinimumWidth = minColumnWidth;
            }

            int total = GetUsableClientWidth();
            // AutoSizeMode and MinimumWidth have already been reset when this returns, so a
            // zero-width grid keeps its old column widths in manual mode.
            if (total <= 0) return; // nothing to size yet (e.g., designer, size 0)

            var pctSpecs = specs.Where(s => s.Mode == ColumnSizeMode.Percentage).ToList();
            var fillSpecs = specs.Where(s => s.Mode == ColumnSizeMode.Fill).ToList();

            // Normalize percentages to sum <= 100 (but leave room for fill columns if any).
            int pctSum = 0;
            for (int i = 0; i < pctSpecs.Count; i++)
            {
                var s = pctSpecs[i];
                // Ensure at least 1% for each pct col
                int clamped = Math.Max(1, s.Percentage);
                // Ensure remaining columns have at least 1% each where possible
                int remaining = pctSpecs.Count - i - 1;
                // The cap keeps 1% for each later percentage column. For example, 60, 50 and 30
                // become 60, 39 and 1: the second column is capped at 100-60-1 and the third at
                // 100-99-0. Fill columns get no reserved share and may be left with nothing.
                int cap = Math.Max(1, 100 - pctSum - remaining);
                if (clamped > cap) clamped = Math.Max(1, cap);
                pctSpecs[i] = new ColumnSizeSpec(s.ColumnIndex, ColumnSizeMode.Percentage, clamped);
                pctSum += clamped;
            }

            // If the sum still exceeds 100, scale down so we don't overshoot.
            int sumAll = pctSpecs.Sum(p => p.Percentage);
            if (sumAll > 100)
            {
                int scale = 100 / sumAll;
                pctSpecs = pctSpecs
                    .Select(p => new ColumnSizeSpec(p.ColumnIndex, ColumnSizeMode.Percentage,
                        Math.Max(1, p.Percentage * scale)))
                    .ToList();
                // Recompute the sum
                sumAll = pctSpecs.Sum(p => p.Percentage);
            }

            // Apply percentage widths
            int pctUsedWidth = 0;
            foreach (var spec in pctSpecs)
            {
                var col = colLookup[spec.ColumnIndex];
                // For example, 25% of 250 px is 62.5, which rounds to 63.
                int width = (int)Math.Round(spec.Percentage / 100.0 * total, MidpointRounding.AwayFromZero);
                // Raising a width to the minimum can push the total past the usable width.
                // Leftover is clamped to 0 below.
                if (width < minColumnWidth) width = minColumnWidth;
                col.Width = width;
                pctUsedWidth += width;
            }

            // Distribute leftover (if any) among Fill columns (rounded evenly)
            int leftover = Math.Max(0, total - pctUsedWidth);
            int fillCount = fillSpecs.Count;
            if (fillCount > 0)
            {
                int baseW = fillCount == 0 ? 0 : leftover / fillCount;
                int rem = fillCount == 0 ? 0 : leftover % fillCount;
                for (int i = 0; i < fillSpecs.Count; i++)
                {
                    var spec = fillSpecs[i];
                    var col = colLookup[spec.ColumnIndex];
                    // The remainder goes one pixel at a time to the first Fill columns. For
                    // example, 101 px across 3 columns gives 34, 34 and 33.
                    int w = baseW + (i < rem ? 1 : 0);
                    // When nothing is left over, each Fill column gets minColumnWidth.
                    if (w < minColumnWidth) w = minColumnWidth;
                    col.Width = w;
                }
            }
        }


        public void StopAutoRecalculate()
        {
            if (_sizeChangedHandler != null)
            {
                _grid.SizeChanged -= _sizeChangedHandler;
                _sizeChangedHandler = null;
            }
            if (_columnAddedHandler != null)
            {
                _grid.ColumnAdded -= _columnAddedHandler;
                _columnAddedHandler = null;
            }
            if (_scrollHandler != null)
            {
                _grid.Scroll -= _scrollHandler;
                _scrollHandler = null;
            }
            if (_rowHeadersWidthChangedHandler != null)
            {
                _grid.RowHeadersWidthChanged -= _rowHeadersWidthChangedHandler;
                _rowHeadersWidthChangedHandler = null;
            }
        }
        
        
        public void StartAutoRecalculate(int minColumnWidth = 5)
        {
            // Unsubscribing first keeps repeated calls from adding a second set of handlers.
            StopAutoRecalculate();

            // Errors from event-driven resizes are logged and swallowed. The initial sizing below
            // is outside this try, so its errors reach the caller.
            _sizeChangedHandler = (s, e) =>
            {
                try
                {
                    ApplyColumnSizing(minColumnWidth);
                }
                catch (Exception ex)
                {
                    _logger.LogError(ex, "[{name}] Error during automatic column resize.", new object[] { nameof(StartAutoRecalculate) });
                }
            };

            // All four events share one handler, so the minColumnWidth given here applies until
            // the next Start call.
            _columnAddedHandler = (s, e) => _sizeChangedHandler(s, e);
            _scrollHandler = (s, e) => _sizeChangedHandler(s, e);
            _rowHeadersWidthChangedHandler = (s, e) => _sizeChangedHandler(s, e);

            _grid.SizeChanged += _sizeChangedHandler;
            _grid.ColumnAdded += _columnAddedHandler;
            _grid.Scroll += _scrollHandler;
            _grid.RowHeadersWidthChanged += _rowHeadersWidthChangedHandler;

            // Initial sizing
            ApplyColumnSizing(minColumnWidth);
        }
        
        
        int GetUsableClientWidth()
        {
            int width = _grid.ClientSize.Width;
            // Subtract row header if visible
            if (_grid.RowHeadersVisible)
                width -= _grid.RowHeadersWidth;
            // Subtract vertical scrollbar if visible
            VScrollBar vScrollBar = _grid.Controls.OfType<VScrollBar>().FirstOrDefault();
            // The vertical scrollbar is found among the grid's child controls and is subtracted
            // only while it is visible.
            if (vScrollBar != null && vScrollBar.Visible)
                width -= vScrollBar.Width;
            // A result of 0 makes ApplyColumnSizingInternal stop before setting any widths.
            return Math.Max(0, width);
        }
    }



    /// <summary>
    /// ColumnIndex is fixed at construction. Mode and Percentage stay mutable, and Percentage is
    /// ignored for Fill.
    /// </summary>
    public sealed class ColumnSizeSpec
    {
        public int ColumnIndex { get; }
        public ColumnSizeMode Mode { get; set; }

        // Only used for Percentage mode
        public int Percentage { get; set; }

        public ColumnSizeSpec(int columnIndex, ColumnSizeMode mode, int percentage = 100)
        {
            ColumnIndex = columnIndex;
            Mode = mode;
            Percentage = percentage;
        }
    }
}
