/*
 * Checks two composer controls on a real form: a font selector keeps the font it is given, and a
 * grid toolbar changes only the family of the selected cells. It then checks that copying grid
 * cells flattens their line breaks and tabs, and that Tab in the table cell editor moves focus to
 * the grid. Private members are reached through reflection.
 */
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using PELTENOR.DocComposer.UI.Controls;
using Xunit;

// The two test classes drive WinForms and GDI+, which must not run side by side.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PELTENOR.DocComposer.UI.Tests
{
    /// <summary>
    /// The composer's font and table cell controls, shown on a plain form.
    /// </summary>
    public sealed class ComposerControlsTests
    {
        private const BindingFlags Hidden = BindingFlags.Instance | BindingFlags.NonPublic;

        /// <summary>
        /// Builds a shown one-row grid with one column per text, no new-row line and every cell
        /// selected, so actions on the selection cover all cells.
        /// </summary>
        private static DataGridView NewGrid(Form form, params string[] texts)
        {
            var grid = new DataGridView { AllowUserToAddRows = false, ColumnCount = texts.Length, RowCount = 1 };
            form.Controls.Add(grid);
            form.Show();
            for (int c = 0; c < texts.Length; c++) grid[c, 0].Value = texts[c];
            grid.SelectAll();
            return grid;
        }

        [Fact]
        public void ChosenFontsAreKeptAsGiven()
        {
            using var selector = new FontSelector();
            int raised = 0;
            selector.SelectedFontChanged += (s, e) => raised++;
            var font = new Font(FontFamily.GenericSansSerif, 10.5f, FontStyle.Italic);
            selector.SelectedFont = font;
            Assert.Equal((font, 1), (selector.SelectedFont, raised));
            // Setting null leaves the previous font in place rather than clearing it.
            selector.SelectedFont = null;
            Assert.Equal(FontStyle.Italic, selector.SelectedFont.Style);

            using var form = new Form();
            var grid = NewGrid(form, "a", "b");
            grid[0, 0].Style.Font = new Font(FontFamily.GenericSansSerif, 9);
            grid[1, 0].Style.Font = new Font(FontFamily.GenericSansSerif, 12);
            using var toolbar = new GridMiniToolbarAdapter(grid);
            // The toolbar is first filled from the selection, so choosing a family in its combo
            // then applies to both selected cells.
            toolbar.GetType().GetMethod("RefreshToolbarFromSelection", Hidden).Invoke(toolbar, null);
            ((ToolStripComboBox)toolbar.GetType().GetField("_fontCombo", Hidden).GetValue(toolbar)).SelectedItem = FontFamily.GenericSerif.Name;
            // Only the family changes: the cells keep their sizes of 9 and 12 points.
            Assert.Equal(new[] { (FontFamily.GenericSerif.Name, 9f), (FontFamily.GenericSerif.Name, 12f) },
                new[] { grid[0, 0].Style.Font, grid[1, 0].Style.Font }.Select(f => (f.FontFamily.Name, f.SizeInPoints)));
        }

        [Fact]
        public void TableCellsAreCopiedAndTabbedThrough()
        {
            using var form = new Form();
            var grid = NewGrid(form, "a\r\nb", "c\td");
            var copier = Activator.CreateInstance(typeof(FontSelector).Assembly.GetType("PELTENOR.DocComposer.UI.Controls.PropertyHandlers.GridCopyPasteHandler"), grid);
            copier.GetType().GetMethod("CopyWithStyle").Invoke(copier, null);
            // The line break in the first cell and the tab in the second become spaces, so the
            // clipboard text splits on its one cell separator into exactly two parts.
            Assert.Equal(new[] { "a b", "c d" }, Clipboard.GetText().Split('\t'));

            var table = new TableDocumentElement();
            var cell = new TableCellProperties();
            form.Controls.Add(table);
            form.Controls.Add(cell);
            cell.Element = table;
            Assert.Null(table.GridElement.CurrentCell);
            var edit = (TextBox)cell.GetType().GetField("EditTextValue", Hidden).GetValue(cell);
            // A Tab key in the cell's edit box hands focus to the table's grid.
            typeof(TextBox).GetMethod("OnKeyDown", Hidden).Invoke(edit, new object[] { new KeyEventArgs(Keys.Tab) });
            Assert.True(table.GridElement.Focused);
        }
    }
}
