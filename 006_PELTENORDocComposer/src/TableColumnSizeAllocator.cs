/*
 * Turns the table's per-column width percentages into fixed cell widths on a DocIO table.
 * AllocateWidthPercentages yields one percentage per header cell. It scales the specified widths
 * so that each unspecified column keeps at least 1 percent, then splits the rest evenly among the
 * unspecified columns. ApplyWidthsTable converts those percentages to widths using the section's
 * client width and writes them into each row's cells. When no column has a width, the table is
 * switched to auto-resize instead.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Syncfusion.DocIO.DLS;

namespace PELTENOR.DocComposer
{
    /// <summary>
    /// ヘッダー行の列幅指定をもとに、表の各列の幅を割り当てる。
    /// </summary>
    internal class TableColumnSizeAllocator
    {
        /// <summary>
        /// テーブルの情報を保持するクラス
        /// </summary>
        private readonly QWTableElement _table;

        public TableColumnSizeAllocator(QWTableElement table)
        {
            _table = table ?? throw new ArgumentNullException(nameof(table));
        }

        private double[] AllocateWidthPercentages()
        {
            // Keys come from the header cells, so ToDictionary throws if two header cells share a
            // ColumnIndex. The later loops look entries up by position i, so the indices are
            // expected to run from 0 to count-1.
            var columnSizeSpecs = _table.HeaderRow.Cells.ToDictionary(c => c.ColumnIndex, p => new QWTableColumnSizeSpec());
            if (columnSizeSpecs == null || columnSizeSpecs.Count == 0) { return Array.Empty<double>(); }

            var specifiedColumnSizes = _table.ColumnSizeSpecs ?? new List<QWTableColumnSizeSpec>();
            foreach (var colIndex in columnSizeSpecs.Keys.ToList())
            {
                var spec = specifiedColumnSizes.FirstOrDefault(s => s.ColumnIndex == colIndex);
                columnSizeSpecs[colIndex] = spec ?? new QWTableColumnSizeSpec { ColumnIndex = colIndex, WidthPercentage = 0 };
            }

            var totalColumnCount = columnSizeSpecs.Count;
            // Widths below 1 count as unspecified; if every column is unspecified, the empty
            // result makes the caller fall back to auto-resize.
            var countOfUnspecifieds = columnSizeSpecs.Count(c => c.Value.WidthPercentage < 1);
            if (totalColumnCount - countOfUnspecifieds == 0) { return Array.Empty<double>(); }

            var specifiedSum = columnSizeSpecs.Where(c => c.Value.WidthPercentage > 0).Sum(c => Math.Min(Math.Max((double)c.Value.WidthPercentage, 0), 100));
            var availablePercent = Math.Max(0, 100 - countOfUnspecifieds * 1.0);
            if (countOfUnspecifieds == 0)
            {
                availablePercent = 100;
            }
            // Specified widths shrink only when their sum exceeds the room left after reserving 1
            // percent per unspecified column. For example, specs 60 and 60 plus one unspecified
            // column give a sum of 120 and room of 99, so the scale is 0.825 and each becomes
            // 49.5.
            var scale = (specifiedSum > 0 && specifiedSum > availablePercent) ? (availablePercent / specifiedSum) : 1.0;

            double usedPercent = 0;
            var result = new double[totalColumnCount];
            for (int i = 0; i < totalColumnCount; i++)
            {
                if (columnSizeSpecs[i].WidthPercentage > 0)
                {
                    var v = Math.Min(Math.Max((double)columnSizeSpecs[i].WidthPercentage, 0), 100) * scale;
                    result[i] = v;
                    usedPercent += v;
                }
            }

            var remaining = Math.Max(0, 100 - usedPercent);
            if (countOfUnspecifieds > 0)
            {
                var minRequiredForUnspecified = countOfUnspecifieds * 1.0;
                // Shrinks the specified widths proportionally so that at least 1 percent per
                // unspecified column remains.
                if (remaining < minRequiredForUnspecified && usedPercent > 0)
                {
                    var needReduction = minRequiredForUnspecified - remaining;
                    var targetFraction = Math.Max(0, (usedPercent - needReduction) / usedPercent);
                    usedPercent = 0;
                    for (int i = 0; i < totalColumnCount; i++)
                    {
                        if (columnSizeSpecs[i].WidthPercentage > 0)
                        {
                            result[i] = result[i] * targetFraction;
                            usedPercent += result[i];
                        }
                    }
                    remaining = Math.Max(0, 100 - usedPercent);
                }

                remaining = Math.Max(remaining, 0);
                // Anything beyond the 1 percent minimum is shared equally. For example, one column
                // at 50 plus two unspecified columns leaves 50, so each unspecified column gets 1
                // + 24 = 25.
                var reservedForUnspecified = Math.Max(0, remaining - minRequiredForUnspecified);
                var surplusPerUnspecified = countOfUnspecifieds > 0 ? (reservedForUnspecified / countOfUnspecifieds) : 0;
                for (int i = 0; i < totalColumnCount; i++)
                {
                    if (columnSizeSpecs[i].WidthPercentage < 1)
                    {
                        result[i] = 1.0 + surplusPerUnspecified;
                    }
                }
            }

            var totalAssigned = result.Sum();
            // Final guard so the columns never total more than 100 percent.
            if (totalAssigned > 100)
            {
                var shrink = 100 / totalAssigned;
                for (int i = 0; i < totalColumnCount; i++) { result[i] = result[i] * shrink; }
            }

            for (int i = 0; i < totalColumnCount; i++) result[i] = Math.Round(result[i], 4);

            return result;
        }

        public void ApplyWidthsTable(IWTable table, IWSection section)
        {
            var widthPercentages = AllocateWidthPercentages();
            if (widthPercentages.Length < 1)
            {
                if (table.TableFormat != null)
                {
                    table.TableFormat.IsAutoResized = true;
                }
                return;
            }

            // Without an explicit section, the document's first section supplies the page width;
            // with neither, the table is left unchanged.
            var targetSection = section ?? (table.Document?.Sections.Count > 0 ? table.Document.Sections[0] : null);
            if (targetSection == null) { return; }
            var contentSize = (double)targetSection.PageSetup.ClientWidth;

            if (table.TableFormat != null) { table.TableFormat.IsAutoResized = false; }
            var total = widthPercentages.Length;
            var widths = new double[total];
            for (int i = 0; i < total; i++) { widths[i] = (widthPercentages[i] / 100.0) * contentSize; }

            for (int r = 0; r < table.Rows.Count; r++)
            {
                var row = table.Rows[r];
                // A row with fewer cells than columns sets only the cells it has, and cells beyond
                // the column count keep their width.
                var cells = Math.Min(row.Cells.Count, widths.Length);
                for (int c = 0; c < cells; c++) { row.Cells[c].Width = (float)widths[c]; }
            }
        }
    }
}
