/*
 * Attaches a floating formatting toolbar (a Syncfusion MiniToolBar) to a DataGridView and writes
 * font, style, alignment and color edits into the Style of each selected cell. A mouse press hides
 * the toolbar and marks a mouse selection. On mouse release, TryShow checks for a rectangular
 * selection of more than one cell, loads the toolbar controls from the selected cells' inherited
 * styles and shows it just below the pointer. Each edit handler sets _stylesChanged, and the
 * StylesChanged event is raised only when the toolbar really closes. While a color dialog is open,
 * _keepFocus stops the toolbar from closing, and keys typed on the toolbar are replayed into the
 * grid.
 */
#nullable disable
using Syncfusion.Windows.Forms.Tools;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI.Controls
{
    public sealed class GridMiniToolbarAdapter : IDisposable
    {
        private ToolStripComboBox _fontCombo;
        private ToolStripComboBox _sizeCombo;
        private ToolStripButton _boldBtn, _italicBtn, _underlineBtn;
        private ToolStripButton _leftBtn, _centerBtn, _rightBtn;
        private ToolStripButton _foreColorBtn, _backColorBtn;
        /// <summary>
        /// Set only while RefreshToolbarFromSelection writes control values, so the handlers those
        /// writes fire return at once and do not restyle cells.
        /// </summary>
        private bool _suspendToolbarEvents = false;
        /// <summary>
        /// True only while a color dialog is open; it cancels toolbar closing and makes HasFocus
        /// report true.
        /// </summary>
        private bool _keepFocus = false;
        private readonly DataGridView _grid;
        private MiniToolBar _mini;
        /// <summary>
        /// Reset each time the toolbar is loaded from a selection, set by every edit that reaches
        /// the cells, and read when the toolbar closes.
        /// </summary>
        private bool _stylesChanged = false;
        /// <summary>
        /// True from MouseDown until the end of MouseUp, so the toolbar is shown only after a
        /// mouse-driven selection, never after a keyboard one.
        /// </summary>
        private bool _mouseSelecting = false;
        private Point _lastMouseScreen;

        public event EventHandler StylesChanged;

        public GridMiniToolbarAdapter(DataGridView grid)
        {
            _grid = grid ?? throw new ArgumentNullException(nameof(grid));
            InitializeControls();
            WireEvents();
        }

        public void Dispose()
        {
            // Unhooking the grid events first keeps them from reaching the toolbar after it is
            // disposed.
            UnwireEvents();
            _mini?.Dispose(); _mini = null;
            _sizeCombo?.Dispose(); _sizeCombo = null;
            DisposeBackColorSwatch();
        }

        private void DisposeBackColorSwatch()
        {
            if (_backColorBtn.Image is not null)
            {
                _backColorBtn.Image.Dispose();
                _backColorBtn.Image = null;
            }
        }

        private void InitializeControls()
        {
            _mini = new MiniToolBar { DropShadowEnabled = true };
            _mini.PreviewKeyDown += (s, e) => HandleMiniToolbarKey(e.KeyCode, Control.ModifierKeys);
            #region _mini.Closing
            _mini.Closing += (s, e) => {
                // Closing is cancelled while a dialog holds _keepFocus or after an item click, so
                // several edits can be made in one session; any other close releases the swatch
                // bitmap and reports the edits.
                if (_keepFocus || e.CloseReason == ToolStripDropDownCloseReason.ItemClicked)
                {
                    e.Cancel = true;
                }
                else
                {
                    DisposeBackColorSwatch();
                    NotifyWhenStylesChanged();
                }
            };
            #endregion

            #region _fontCombo
            _fontCombo = new ToolStripComboBox
            {
                Width = 150,
                DropDownStyle = ComboBoxStyle.DropDownList,
                Margin = new Padding(2, 2, 6, 2)
            };
            // Lists every installed font family by name.
            _fontCombo.Items.AddRange([.. FontFamily.Families.Select(f => f.Name)]);
            _fontCombo.SelectedItem = SystemFonts.MessageBoxFont.FontFamily.Name;
            _fontCombo.SelectedIndexChanged += (s, e) => ApplyFont();
            #endregion

            #region _sizeCombo
            _sizeCombo = new ToolStripComboBox
            {
                Width = 60,
                DropDownStyle = ComboBoxStyle.DropDownList,
                Margin = new Padding(0, 2, 6, 2)
            };
            _sizeCombo.Items.AddRange(["8", "9", "10", "11", "12", "14", "16", "18", "24", "28", "32", "36", "48", "72"]);
            _sizeCombo.SelectedItem = "12";
            _sizeCombo.SelectedIndexChanged += (s, e) => ApplyFont();
            #endregion

            #region _boldBtn, _italicBtn, _underlineBtn
            _boldBtn = new ToolStripButton("B")
            {
                CheckOnClick = true,
                Font = new Font(SystemFonts.DefaultFont, FontStyle.Bold)
            };
            _italicBtn = new ToolStripButton("I")
            {
                CheckOnClick = true,
                Font = new Font(SystemFonts.DefaultFont, FontStyle.Italic)
            };
            _underlineBtn = new ToolStripButton("U")
            {
                CheckOnClick = true,
                Font = new Font(SystemFonts.DefaultFont, FontStyle.Underline)
            };
            _boldBtn.Click += (s, e) => ToggleFontStyle(FontStyle.Bold, _boldBtn.Checked);
            _italicBtn.Click += (s, e) => ToggleFontStyle(FontStyle.Italic, _italicBtn.Checked);
            _underlineBtn.Click += (s, e) => ToggleFontStyle(FontStyle.Underline, _underlineBtn.Checked);
            #endregion

            #region _leftBtn, _centerBtn, _rightBtn
            // The alignment buttons show only images; their text is empty.
            _leftBtn = new ToolStripButton("")
            {
                ToolTipText = "Align Left"
            };
            _leftBtn.Click += (s, e) => ApplyAlign(DataGridViewContentAlignment.MiddleLeft);
            _leftBtn.Image = Properties.Resources.AlignLeft;
            _leftBtn.ImageScaling = ToolStripItemImageScaling.SizeToFit;

            _centerBtn = new ToolStripButton("")
            {
                ToolTipText = "Align Center"
            };
            _centerBtn.Click += (s, e) => ApplyAlign(DataGridViewContentAlignment.MiddleCenter);
            _centerBtn.Image = Properties.Resources.AlignCenter;
            _centerBtn.ImageScaling = ToolStripItemImageScaling.SizeToFit;

            _rightBtn = new ToolStripButton("")
            {
                ToolTipText = "Align Right"
            };
            _rightBtn.Click += (s, e) => ApplyAlign(DataGridViewContentAlignment.MiddleRight);
            _rightBtn.Image = Properties.Resources.AlignRight;
            _rightBtn.ImageScaling = ToolStripItemImageScaling.SizeToFit;
            #endregion

            #region _foreColorBtn, _backColorBtn
            _foreColorBtn = new ToolStripButton("A")
            {
                ToolTipText = "Text Color",
                Font = new Font(SystemFonts.DefaultFont.FontFamily, 10f, FontStyle.Bold | FontStyle.Underline)
            };
            // This button shows a bitmap swatch of the current fill color, which is rebuilt on
            // each refresh and released on close.
            _backColorBtn = new ToolStripButton("")
            {
                ToolTipText = "Fill Color"
            };
            _foreColorBtn.Click += (s, e) => ApplyForeColor();
            _backColorBtn.Click += (s, e) => ApplyBackColor();
            #endregion

            #region AddStripItems
            _mini.Items.Add(_fontCombo);
            _mini.Items.Add(_sizeCombo);
            _mini.Items.Add(new ToolStripSeparator());
            _mini.Items.Add(_boldBtn);
            _mini.Items.Add(_italicBtn);
            _mini.Items.Add(_underlineBtn);
            _mini.Items.Add(new ToolStripSeparator());
            _mini.Items.Add(_leftBtn);
            _mini.Items.Add(_centerBtn);
            _mini.Items.Add(_rightBtn);
            _mini.Items.Add(new ToolStripSeparator());
            _mini.Items.Add(_foreColorBtn);
            _mini.Items.Add(_backColorBtn);
            #endregion

            // AssociatedControl ties the toolbar to the grid it formats.
            _mini.AssociatedControl = _grid;
        }

        public void WireEvents()
        {
            _grid.SelectionChanged += Grid_SelectionChanged;
            _grid.MouseDown += Grid_MouseDown;
            _grid.MouseUp += Grid_MouseUp;
            _grid.Leave += Grid_Leave;
        }

        public void UnwireEvents()
        {
            _grid.SelectionChanged -= Grid_SelectionChanged;
            _grid.MouseDown -= Grid_MouseDown;
            _grid.MouseUp -= Grid_MouseUp;
            _grid.Leave -= Grid_Leave;
        }

        /// <summary>
        /// Pure Shift, Ctrl and Alt presses and Escape are ignored. Any other key hides the
        /// toolbar, then the BeginInvoke callback runs after the hide is processed, gives focus
        /// back to the grid and replays the key there, so typing carries on in the grid.
        /// </summary>
        private void HandleMiniToolbarKey(Keys key, Keys modifiers)
        {
            if (key is Keys.ShiftKey or Keys.ControlKey or Keys.Menu or Keys.Escape) return;
            if (_mini.Visible) _mini.Hide();
            _ = _grid.BeginInvoke(() =>
            {
                if (!_grid.IsDisposed && _grid.CanFocus)
                {
                    _ = _grid.Focus();
                    SendKeyToGrid(key, modifiers);
                }
            });
        }

        /// <summary>
        /// Keys that BuildSendKeysString cannot express produce null, and nothing is sent for them.
        /// </summary>
        private static void SendKeyToGrid(Keys key, Keys modifiers)
        {
            var s = BuildSendKeysString(key, modifiers);
            if (!string.IsNullOrEmpty(s)) SendKeys.Send(s);
        }

        /// <summary>
        /// Builds a SendKeys string: modifier prefixes ^ for Ctrl, + for Shift and % for Alt, then
        /// the key. For example, Ctrl+Shift with Keys.C gives "^+c". Letters are lowercased because
        /// the Keys value casts to the uppercase character, and Shift is carried only by the
        /// prefix. Digits come from the offset from D0, so D7 gives "7". Function keys and anything
        /// else unlisted give null.
        /// </summary>
        private static string BuildSendKeysString(Keys key, Keys modifiers)
        {
            string mod = "";
            if (modifiers.HasFlag(Keys.Control)) mod += "^";
            if (modifiers.HasFlag(Keys.Shift)) mod += "+";
            if (modifiers.HasFlag(Keys.Alt)) mod += "%";
            return key switch
            {
                Keys.Escape => $"{mod}{{ESC}}",
                Keys.Return => $"{mod}{{ENTER}}",
                Keys.Tab => $"{mod}{{TAB}}",
                Keys.Back => $"{mod}{{BACKSPACE}}",
                Keys.Delete => $"{mod}{{DELETE}}",
                Keys.Space => $"{mod} ", // Note: Space needs a trailing space
                Keys.Left => $"{mod}{{LEFT}}",
                Keys.Right => $"{mod}{{RIGHT}}",
                Keys.Up => $"{mod}{{UP}}",
                Keys.Down => $"{mod}{{DOWN}}",
                _ when key >= Keys.A && key <= Keys.Z => mod + ((char)key).ToString().ToLowerInvariant(),
                _ when key >= Keys.D0 && key <= Keys.D9 => mod + ((char)('0' + (key - Keys.D0))),
                _ => null
            };
        }

        /// <summary>
        /// Lets callers see whether the toolbar is visible and either holds focus or has a color
        /// dialog open.
        /// </summary>
        public bool HasFocus()
        {
            return _mini.Visible && (_mini.ContainsFocus || _keepFocus);
        }

        /// <summary>
        /// A null bounds result counts as no multi-cell selection.
        /// </summary>
        private bool HasMultiCellSelection()
        {
            var bounds = _grid.GetRectangularSelectionBounds();
            return bounds is not null && !bounds.SingleCellSelection;
        }

        /// <summary>
        /// The hide check runs before the mouse check, so a single-cell or empty selection hides
        /// the toolbar on any call. Showing also needs _mouseSelecting, and the controls are loaded
        /// before Show so they open with current values.
        /// </summary>
        private void TryShow()
        {
            if (!HasMultiCellSelection())
            {
                _mini.Hide();
                return;
            }
            if (!_mouseSelecting) return;
            RefreshToolbarFromSelection();
            ShowNear(_lastMouseScreen);
        }

        /// <summary>
        /// Raised once per toolbar close, and only if some edit was applied since the last refresh.
        /// </summary>
        private void NotifyWhenStylesChanged()
        {
            if (_stylesChanged) StylesChanged?.Invoke(this, EventArgs.Empty);
        }

        private void ShowNear(Point screenPoint)
        {
            // Places the toolbar 15 pixels below the pointer so it does not cover the cell just
            // released.
            var p = new Point(screenPoint.X, screenPoint.Y + 15);
            _mini.Show(p);
        }

        private void RefreshToolbarFromSelection()
        {
            // Header cells (negative row index) and the new-row placeholder are skipped. If
            // nothing is left, the method returns without resetting _stylesChanged or touching the
            // controls.
            var cells = _grid.SelectedCells.Cast<DataGridViewCell>()
                .Where(c => c.RowIndex >= 0 && !c.OwningRow.IsNewRow)
                .ToList();
            if (cells.Count == 0) return;
            _stylesChanged = false;

            // Capture the distinct values across all selected cells
            var fontFamilies = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            var fontSizes = new HashSet<float>();
            var foreColors = new HashSet<Color>();
            var backColors = new HashSet<Color>();
            bool bold = true, italic = true, underline = true;
            var alignments = new HashSet<DataGridViewContentAlignment>();
            foreach (var cell in cells)
            {
                var style = cell.InheritedStyle;
                Font f = style?.Font ?? _grid.Font;
                fontFamilies.Add(f.FontFamily.Name);
                // Sizes are rounded to one decimal, so 10.0 and 10.04 count as the same 10 pt
                // value.
                fontSizes.Add((float)Math.Round(f.SizeInPoints, 1));
                foreColors.Add(style.ForeColor);
                backColors.Add(style.BackColor);
                // Each flag starts true and is cleared by any cell without it, so a button is
                // checked only when every selected cell has that style.
                if (!f.Bold) bold = false;
                if (!f.Italic) italic = false;
                if (!f.Underline) underline = false;
                alignments.Add(style.Alignment);
            }

            // Single selection is common: show its exact state.
            // Multiple selections: indeterminate state where changes are applied to ALL selected cells.
            _suspendToolbarEvents = true;
            try
            {
                // The selection is cleared before Text is set, so a mixed value leaves the box
                // blank. ApplyFont then treats a blank family or size as keep each cell's own.
                _fontCombo.SelectedIndex = -1;
                _fontCombo.Text = fontFamilies.Count == 1 ? fontFamilies.First() : string.Empty;

                _sizeCombo.SelectedIndex = -1;
                _sizeCombo.Text = fontSizes.Count == 1
                    ? fontSizes.First().ToString(CultureInfo.InvariantCulture)
                    : string.Empty; // indeterminate

                // Mixed text colors show black and mixed fill colors show white; the dialogs open
                // with that color.
                _foreColorBtn.ForeColor = foreColors.Count == 1 ? foreColors.First() : Color.Black;

                DisposeBackColorSwatch();
                var swatchColor = backColors.Count == 1 ? backColors.First() : Color.White;
                _backColorBtn.Image = SwatchImages.Create(swatchColor, new(16, 16));
                _backColorBtn.BackColor = swatchColor;

                _boldBtn.Checked = bold;
                _italicBtn.Checked = italic;
                _underlineBtn.Checked = underline;

                if (alignments.Count == 1)
                {
                    var a = alignments.First();
                    // Any vertical variant counts, so TopLeft, MiddleLeft and BottomLeft all check
                    // the left button.
                    _leftBtn.Checked = a is DataGridViewContentAlignment.MiddleLeft or DataGridViewContentAlignment.TopLeft or DataGridViewContentAlignment.BottomLeft;
                    _centerBtn.Checked = a is DataGridViewContentAlignment.MiddleCenter or DataGridViewContentAlignment.TopCenter or DataGridViewContentAlignment.BottomCenter;
                    _rightBtn.Checked = a is DataGridViewContentAlignment.MiddleRight or DataGridViewContentAlignment.TopRight or DataGridViewContentAlignment.BottomRight;
                }
                else
                {
                    // With mixed alignments, no button is checked.
                    _leftBtn.Checked = _centerBtn.Checked = _rightBtn.Checked = false;
                }
            }
            finally
            {
                _suspendToolbarEvents = false;
            }
        }

        /// <summary>
        /// Adds or removes a single flag on each selected cell's inherited font and keeps its other
        /// flags. For example, Bold|Italic with Italic switched off becomes Bold.
        /// </summary>
        private void ToggleFontStyle(FontStyle style, bool setOn)
        {
            if (_suspendToolbarEvents) return;
            foreach (DataGridViewCell cell in _grid.SelectedCells)
            {
                var baseFont = cell.InheritedStyle?.Font ?? _grid.Font;
                var newStyle = setOn ? baseFont.Style | style : baseFont.Style & ~style;
                // The temporary font is disposed by using, so a clone is stored. Copying
                // cell.Style first keeps the cell's other style settings.
                using (var f = new Font(baseFont, newStyle))
                {
                    cell.Style = new DataGridViewCellStyle(cell.Style) { Font = (Font)f.Clone() };
                }
            }
            _stylesChanged = true;
        }

        private void ApplyFont()
        {
            if (_suspendToolbarEvents) return;
            // If the size box is empty, as with mixed sizes, the parse fails and each cell keeps
            // its own size.
            bool hasSize = float.TryParse(_sizeCombo.Text, NumberStyles.Float, CultureInfo.InvariantCulture, out var size);
            foreach (DataGridViewCell cell in _grid.SelectedCells)
            {
                var baseFont = cell.InheritedStyle?.Font ?? _grid.Font;
                var style = baseFont.Style;
                // A blank family box keeps each cell's own family and keeps its style flags. For
                // example, a blank family with size 14 gives each cell its own family at 14 pt.
                using var f = new Font(string.IsNullOrWhiteSpace(_fontCombo.Text) ? baseFont.FontFamily.Name : _fontCombo.Text, hasSize ? size : baseFont.SizeInPoints, style);
                cell.Style = new DataGridViewCellStyle(cell.Style) { Font = (Font)f.Clone() };
            }
            _stylesChanged = true;
        }

        /// <summary>
        /// The stored alignment is moved to the top row of its column. For example, the center
        /// button's MiddleCenter is saved as TopCenter. The button to keep checked is found from
        /// the requested value.
        /// </summary>
        private void ApplyAlign(DataGridViewContentAlignment align)
        {
            if (_suspendToolbarEvents) return;
            var normalized = NormalizeAlignment(align);
            foreach (DataGridViewCell cell in _grid.SelectedCells)
            {
                cell.Style = new DataGridViewCellStyle(cell.Style) { Alignment = normalized };
            }
            UncheckAlignOthers(align);
            _stylesChanged = true;
        }

        /// <summary>
        /// Checks only the button for the column of the given alignment and clears the other two.
        /// </summary>
        private void UncheckAlignOthers(DataGridViewContentAlignment alignToKeep)
        {
            var checkedBtn = GetAlignButton(alignToKeep);
            foreach (var b in new ToolStripButton[] { _leftBtn, _centerBtn, _rightBtn })
                b.Checked = (b == checkedBtn);
        }

        /// <summary>
        /// _keepFocus holds the toolbar open during the modal dialog and is cleared in finally even
        /// if the dialog is cancelled. A cancel returns before any cell changes and before
        /// _stylesChanged is set.
        /// </summary>
        private void ApplyForeColor()
        {
            if (_suspendToolbarEvents) return;
            _keepFocus = true;
            try
            {
                using var picker = new ColorPickerDialog { SelectedColor = _foreColorBtn.ForeColor };
                picker.SetExtraTitleInfo("Foreground Color");
                if (picker.ShowDialog(_grid.FindForm()) != DialogResult.OK) return;
                foreach (DataGridViewCell cell in _grid.SelectedCells)
                {
                    // SelectionForeColor is set as well, so the new color also shows while the
                    // cells stay selected.
                    cell.Style = new DataGridViewCellStyle(cell.Style)
                    {
                        ForeColor = picker.SelectedColor,
                        SelectionForeColor = picker.SelectedColor
                    };
                }
                _foreColorBtn.ForeColor = picker.SelectedColor;
                _stylesChanged = true;
                // Focus goes back to the toolbar after the dialog so it stays usable.
                _mini.Focus();
            }
            finally
            {
                _keepFocus = false;
            }
        }

        /// <summary>
        /// Works the same way as ApplyForeColor for the fill color, and also redraws the swatch
        /// from the chosen color.
        /// </summary>
        private void ApplyBackColor()
        {
            if (_suspendToolbarEvents) return;
            _keepFocus = true;
            try
            {
                using var picker = new ColorPickerDialog() { SelectedColor = _backColorBtn.BackColor };
                picker.SetExtraTitleInfo("Background Color");
                if (picker.ShowDialog(_grid.FindForm()) != DialogResult.OK) return;
                foreach (DataGridViewCell cell in _grid.SelectedCells)
                {
                    // SelectionBackColor is set as well, so the fill shows while the cells stay
                    // selected.
                    cell.Style = new DataGridViewCellStyle(cell.Style)
                    {
                        BackColor = picker.SelectedColor,
                        SelectionBackColor = picker.SelectedColor
                    };
                }
                _backColorBtn.Image = SwatchImages.Create(picker.SelectedColor, new(16, 16));
                _backColorBtn.BackColor = picker.SelectedColor;
                _stylesChanged = true;
                _mini.Focus();
            }
            finally
            {
                _keepFocus = false;
            }
        }

        /// <summary>
        /// Maps an alignment to the button for its column; NotSet and any other value fall back to
        /// the left button.
        /// </summary>
        private ToolStripButton GetAlignButton(DataGridViewContentAlignment align)
        {
            return align switch
            {
                DataGridViewContentAlignment.TopLeft or DataGridViewContentAlignment.MiddleLeft or DataGridViewContentAlignment.BottomLeft => _leftBtn,
                DataGridViewContentAlignment.TopCenter or DataGridViewContentAlignment.MiddleCenter or DataGridViewContentAlignment.BottomCenter => _centerBtn,
                DataGridViewContentAlignment.TopRight or DataGridViewContentAlignment.MiddleRight or DataGridViewContentAlignment.BottomRight => _rightBtn,
                _ => _leftBtn,
            };
        }

        /// <summary>
        /// Keeps the horizontal column and fixes the vertical part to top; a value outside the nine
        /// cases becomes TopLeft.
        /// </summary>
        private DataGridViewContentAlignment NormalizeAlignment(DataGridViewContentAlignment align)
        {
            return align switch
            {
                DataGridViewContentAlignment.TopLeft or DataGridViewContentAlignment.MiddleLeft or DataGridViewContentAlignment.BottomLeft => DataGridViewContentAlignment.TopLeft,
                DataGridViewContentAlignment.TopCenter or DataGridViewContentAlignment.MiddleCenter or DataGridViewContentAlignment.BottomCenter => DataGridViewContentAlignment.TopCenter,
                DataGridViewContentAlignment.TopRight or DataGridViewContentAlignment.MiddleRight or DataGridViewContentAlignment.BottomRight => DataGridViewContentAlignment.TopRight,
                _ => DataGridViewContentAlignment.TopLeft
            };
        }

        /// <summary>
        /// The toolbar is hidden when focus leaves the grid.
        /// </summary>
        private void Grid_Leave(object sender, EventArgs e)
        {
            _mini.Hide();
        }

        /// <summary>
        /// Hiding on press keeps the toolbar out of the way while a new selection is dragged.
        /// </summary>
        private void Grid_MouseDown(object sender, MouseEventArgs e)
        {
            _mouseSelecting = true;
            _mini.Hide();
        }

        private void Grid_MouseUp(object sender, MouseEventArgs e)
        {
            // The point is converted to screen coordinates because the toolbar is placed on
            // screen. _mouseSelecting is cleared only after TryShow, which needs it to be true.
            _lastMouseScreen = _grid.PointToScreen(e.Location);
            TryShow();
            _mouseSelecting = false;
        }

        /// <summary>
        /// Selection changes only hide the toolbar when the selection is not multi-cell; showing is
        /// left to mouse release.
        /// </summary>
        private void Grid_SelectionChanged(object sender, EventArgs e)
        {
            if (!HasMultiCellSelection())
            {
                _mini.Hide();
                return;
            }
        }
    }
}
