using System.Drawing;
using System.Windows.Forms;


namespace PELTENOR.DocComposer.UI.Controls
{
    public static class DataGridViewExtensions
    {
        /// <summary>
        /// Returns the smallest rectangle that encloses the current selection
        /// if and only if the selection is rectangular and contiguous.
        /// Otherwise returns null (e.g. ctrl-clicked scattered cells).
        /// </summary>
        public static GridSelectionBounds GetRectangularSelectionBounds(this DataGridView dataGrid)
        {
            if (dataGrid == null)
                return null;

            DataGridViewSelectedCellCollection selectedCells = dataGrid.SelectedCells;
            if (selectedCells == null || selectedCells.Count == 0)
                return null;

            int top = int.MaxValue, bottom = int.MinValue;
            int left = int.MaxValue, right = int.MinValue;

            // Bounds are inclusive row and column indices.
            foreach (DataGridViewCell cell in selectedCells)
            {
                if (cell.RowIndex < top) top = cell.RowIndex;
                if (cell.RowIndex > bottom) bottom = cell.RowIndex;
                if (cell.ColumnIndex < left) left = cell.ColumnIndex;
                if (cell.ColumnIndex > right) right = cell.ColumnIndex;
            }

            if (top == int.MaxValue) // No valid cells
                return null;

            // Check for contiguous rectangle
            int expectedCount = (bottom - top + 1) * (right - left + 1);
            if (selectedCells.Count != expectedCount)
                return null; // scattered (ctrl-click) selection

            return new GridSelectionBounds
            {
                Top = top,
                Left = left,
                Bottom = bottom,
                Right = right
            };
        }


        /// <summary>
        /// Clears the selection and makes the given cell the current and only selected cell.
        /// <br/> -1,-1 = DeSelect All, deselect all the cells in the grid.
        /// </summary>
        /// <param name="rowPosition">. Response to Row Position. a value of -1 is a DeSelect All directive.</param>
        /// <param name="colPosition">. Response to Column Position . a value of -1 is a DeSelect All directive.</param>
        public static void EnforceSingleCellSelection(this DataGridView gridView, int rowPosition, int colPosition)
        {
            if (gridView == null)
                return;

            DataGridViewCell newCell = null;
            // Any out-of-range index, not just -1, clears the selection and leaves no current
            // cell.
            if (rowPosition >= 0 && colPosition >= 0 &&
                rowPosition < gridView.RowCount &&
                colPosition < gridView.ColumnCount)
            {
                newCell = gridView[colPosition, rowPosition];
            }

            // Existing selections are cleared first, and the new cell is then selected explicitly.
            // This leaves exactly one selected cell.
            gridView.ClearSelection();
            gridView.CurrentCell = newCell;
            if (newCell != null)
                gridView.CurrentCell.Selected = true;
        }

        /// <summary>
        /// Hit-tests the given client coordinates and returns the cell that
        /// contains that point, or null if the point is on a header, fill area,
        /// or any non-cell part of the grid.
        /// </summary>
        public static DataGridViewCell GetCellAt(this DataGridView gridView, Point clientPoint)
        {
            var info = gridView.HitTest(clientPoint.X, clientPoint.Y);
            // The negative-index checks exclude row and column headers, which report an index of
            // -1.
            if (info.Type == DataGridViewHitTestType.Cell &&
                info.RowIndex >= 0 &&
                info.ColumnIndex >= 0)
            {
                return gridView[info.ColumnIndex, info.RowIndex];
            }
            return null;
        }
    }



    public sealed class GridSelectionBounds
    {
        public int Top { get; set; }
        public int Left { get; set; }
        public int Bottom { get; set; }
        public int Right { get; set; }

        /// <summary>
        /// Bounds are inclusive, so Top 2 and Bottom 4 give a RowCount of 3.
        /// </summary>
        public int RowCount => Bottom - Top + 1;
        public int ColumnCount => Right - Left + 1;

        public bool SingleCellSelection => Top == Bottom && Left == Right;
    }
}
