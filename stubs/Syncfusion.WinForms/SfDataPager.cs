// Stands in for Syncfusion.WinForms.DataPager.SfDataPager (+ .Enums, .Events) on plain WinForms buttons: first,
// previous, up to five page numbers, next, last, and a page-number box. It pages nothing itself; a change of the
// selected page raises PageIndexChanged for the owner, which loads that page.
using System.Drawing;
using System.Windows.Forms;
using Syncfusion.WinForms.DataPager.Enums;
using Syncfusion.WinForms.DataPager.Events;

namespace Syncfusion.WinForms.DataPager
{
    public class SfDataPager : Control
    {
        readonly FlowLayoutPanel _bar = new FlowLayoutPanel { Dock = DockStyle.Fill, WrapContents = false };
        int _pageCount = 1, _selectedPageIndex;
        bool _showNavigationTextBox;

        public SfDataPager()
        {
            Controls.Add(_bar);
            BuildButtons();
        }

        public event EventHandler<PageIndexChangedEventArgs> PageIndexChanged;

        /// <summary>
        /// PageSize and the flags below are only stored, so they change neither the buttons nor
        /// what is shown. The library's pager, by contrast, splits its data source into pages of
        /// PageSize items.
        /// </summary>
        public int PageSize { get; set; }
        public PageDisplayMode DisplayMode { get; set; }
        public bool AllowOnDemandPaging { get; set; }
        public bool AllowGridPaging { get; set; }
        public bool CanOverrideStyle { get; set; }
        public bool ShowNavigationTextBox { get => _showNavigationTextBox; set { _showNavigationTextBox = value; BuildButtons(); } }

        public int PageCount
        {
            get => _pageCount;
            set
            {
                _pageCount = Math.Max(1, value);
                if (_selectedPageIndex >= _pageCount) SelectedPageIndex = _pageCount - 1;
                else BuildButtons();
            }
        }

        public int SelectedPageIndex
        {
            get => _selectedPageIndex;
            set
            {
                if (value == _selectedPageIndex || value < 0 || value >= _pageCount) return;
                _selectedPageIndex = value;
                BuildButtons();
                PageIndexChanged?.Invoke(this, new PageIndexChangedEventArgs(value));
            }
        }

        void BuildButtons()
        {
            foreach (Control control in _bar.Controls.Cast<Control>().ToList()) control.Dispose();
            AddButton("|<", 0);
            AddButton("<", _selectedPageIndex - 1);
            var first = Math.Max(0, Math.Min(_selectedPageIndex - 2, _pageCount - 5));
            for (var page = first; page < Math.Min(_pageCount, first + 5); page++)
                AddButton((page + 1).ToString(), page);
            AddButton(">", _selectedPageIndex + 1);
            AddButton(">|", _pageCount - 1);
            if (!_showNavigationTextBox) return;
            var pageBox = new TextBox { Width = 40, Text = (_selectedPageIndex + 1).ToString() };
            pageBox.KeyDown += (s, e) =>
            {
                if (e.KeyCode == Keys.Enter && int.TryParse(pageBox.Text, out var page)) SelectPageLater(page - 1);
            };
            _bar.Controls.Add(pageBox);
            _bar.Controls.Add(new Label { AutoSize = true, Text = "/ " + _pageCount, Padding = new Padding(0, 5, 0, 0) });
        }

        // The buttons are rebuilt on a change, so the change waits until the clicked control's own event is over.
        void SelectPageLater(int pageIndex) => BeginInvoke(new Action(() => SelectedPageIndex = pageIndex));

        void AddButton(string text, int pageIndex)
        {
            var button = new Button
            {
                Text = text, AutoSize = true, MinimumSize = new Size(30, 0), AutoSizeMode = AutoSizeMode.GrowAndShrink,
                Enabled = pageIndex >= 0 && pageIndex < _pageCount && pageIndex != _selectedPageIndex
            };
            button.Click += (s, e) => SelectPageLater(pageIndex);
            _bar.Controls.Add(button);
        }
    }
}

namespace Syncfusion.WinForms.DataPager.Enums
{
    public enum PageDisplayMode { FirstLastPreviousNextNumeric }
}

namespace Syncfusion.WinForms.DataPager.Events
{
    public class PageIndexChangedEventArgs : EventArgs
    {
        public PageIndexChangedEventArgs(int newPageIndex) => NewPageIndex = newPageIndex;

        public int NewPageIndex { get; }
    }
}
