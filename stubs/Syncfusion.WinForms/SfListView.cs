// Stands in for Syncfusion.WinForms.ListView.SfListView (+ .Events) and the grouping of Syncfusion.DataSource
// (+ .Extensions), on an owner-drawn ListBox. The rows are the DataSource's items grouped by the GroupDescriptors'
// properties, each group under a header row that a click folds or unfolds; an IBindingList source is followed as
// it changes. SelectionChanged reports the user's choices; DrawItem lets the owner draw a row or change its text
// and image.
using System.Collections;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Syncfusion.DataSource;
using Syncfusion.WinForms.ListView.Events;
using DrawItemEventArgs = Syncfusion.WinForms.ListView.Events.DrawItemEventArgs;

namespace Syncfusion.WinForms.ListView
{
    public class SfListView : ListBox
    {
        object _dataSource;
        object _selectedItem;
        bool _filling;
        Font _headerFont;

        public SfListView()
        {
            DrawMode = DrawMode.OwnerDrawFixed;
            View = new ListViewData(this);
        }

        public new event EventHandler<DrawItemEventArgs> DrawItem;
        public event EventHandler<ItemSelectionChangedEventArgs> SelectionChanged;

        public ListViewData View { get; }
        public ListViewStyleInfo Style { get; } = new ListViewStyleInfo();
        /// <summary>
        /// Both only store a value: the ListBox keeps its own scrollbars and scroll step. The
        /// library's list hides its scrollbars or changes the step by them.
        /// </summary>
        public bool AutoHideScrollBars { get; set; }
        public int VerticalScrollIncrement { get; set; }

        public new object DataSource
        {
            get => _dataSource;
            set
            {
                if (_dataSource is IBindingList oldList) oldList.ListChanged -= DataSource_ListChanged;
                _dataSource = value;
                if (_dataSource is IBindingList newList) newList.ListChanged += DataSource_ListChanged;
                View.Rebuild();
            }
        }

        public new object SelectedItem
        {
            get => _selectedItem;
            set { _selectedItem = value; ShowSelection(); }
        }

        public void ExpandGroup(GroupResult group)
        {
            group.IsExpanded = true;
            View.Rebuild();
        }

        public int GetRowIndexAtPoint(Point point)
        {
            var index = IndexFromPoint(point);
            return index == NoMatches ? -1 : index;
        }

        internal string GetText(object item) =>
            item is GroupResult group ? (group.IsExpanded ? "- " : "+ ") + group.Key
            : Convert.ToString(string.IsNullOrEmpty(DisplayMember) ? item : TypeDescriptor.GetProperties(item).Find(DisplayMember, true)?.GetValue(item));

        internal void ShowRows(List<object> items)
        {
            if (!items.Contains(_selectedItem)) _selectedItem = null;
            _filling = true;
            try
            {
                BeginUpdate();
                Items.Clear();
                Items.AddRange(View.DisplayItems.ToArray());
                EndUpdate();
                ShowSelection();
            }
            finally
            {
                _filling = false;
            }
        }

        void ShowSelection()
        {
            var wasFilling = _filling;
            _filling = true;
            try
            {
                base.SelectedIndex = _selectedItem == null ? -1 : View.DisplayItems.IndexOf(_selectedItem);
            }
            finally
            {
                _filling = wasFilling;
            }
        }

        void DataSource_ListChanged(object sender, ListChangedEventArgs e) => View.Rebuild();

        /// <summary>
        /// Only one row is ever selected, so AddedItems and RemovedItems hold at most one item
        /// each, while the library's list can also select several rows at once.
        /// </summary>
        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            if (_filling) return;
            var row = base.SelectedIndex < 0 ? null : View.DisplayItems[base.SelectedIndex];
            if (row is GroupResult group)
            {
                // A header row is not selected: a click on it folds or unfolds its group.
                group.IsExpanded = !group.IsExpanded;
                View.Rebuild();
                return;
            }
            var removed = _selectedItem;
            _selectedItem = row;
            SelectionChanged?.Invoke(this, new ItemSelectionChangedEventArgs(
                row == null ? new List<object>() : new List<object> { row },
                removed == null ? new List<object>() : new List<object> { removed }));
        }

        protected override void OnDrawItem(System.Windows.Forms.DrawItemEventArgs e)
        {
            if (e.Index < 0 || e.Index >= View.DisplayItems.Count) return;
            var row = View.DisplayItems[e.Index];
            var isHeader = row is GroupResult;
            var selected = (e.State & DrawItemState.Selected) != 0 && !isHeader;
            e.Graphics.FillRectangle(selected ? SystemBrushes.Highlight : isHeader ? SystemBrushes.Control : SystemBrushes.Window, e.Bounds);
            var args = new DrawItemEventArgs(row, GetText(row), isHeader ? _headerFont ??= new Font(Font, FontStyle.Bold) : Font, e.Graphics, e.Bounds);
            DrawItem?.Invoke(this, args);
            if (args.Handled) return;
            var textLeft = e.Bounds.Left + 2;
            if (args.Image != null)
            {
                // The image goes left of the text, centred in the row (the alignment our callers ask for).
                e.Graphics.DrawImage(args.Image, textLeft, e.Bounds.Top + (e.Bounds.Height - args.Image.Height) / 2, args.Image.Width, args.Image.Height);
                textLeft += args.Image.Width + 2;
            }
            TextRenderer.DrawText(e.Graphics, args.Text, args.Style.Font,
                new Rectangle(textLeft, e.Bounds.Top, e.Bounds.Right - textLeft, e.Bounds.Height),
                selected ? SystemColors.HighlightText : ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
        }
    }

    // The rows as the list shows them, and the groups they fall in.
    public class ListViewData
    {
        readonly SfListView _owner;

        internal ListViewData(SfListView owner)
        {
            _owner = owner;
            GroupDescriptors.CollectionChanged += (s, e) => Rebuild();
        }

        public ObservableCollection<GroupDescriptor> GroupDescriptors { get; } = new ObservableCollection<GroupDescriptor>();
        public List<GroupResult> Groups { get; } = new List<GroupResult>();
        public List<object> DisplayItems { get; } = new List<object>();

        internal void Rebuild()
        {
            var items = (_owner.DataSource as IEnumerable)?.Cast<object>().ToList() ?? new List<object>();
            var oldGroups = Groups.ToList();
            Groups.Clear();
            DisplayItems.Clear();
            // Only the first descriptor groups the rows and any further ones are ignored, whereas
            // the library nests one level of groups for each descriptor.
            var descriptor = GroupDescriptors.FirstOrDefault();
            if (descriptor == null)
            {
                DisplayItems.AddRange(items);
            }
            else
            {
                foreach (var item in items)
                {
                    var key = TypeDescriptor.GetProperties(item).Find(descriptor.PropertyName, true)?.GetValue(item);
                    var group = Groups.FirstOrDefault(g => Equals(g.Key, key));
                    if (group == null)
                    {
                        group = new GroupResult(key) { IsExpanded = oldGroups.FirstOrDefault(g => Equals(g.Key, key))?.IsExpanded ?? true };
                        Groups.Add(group);
                    }
                    group.Items.Add(item);
                }
                foreach (var group in Groups)
                {
                    DisplayItems.Add(group);
                    if (group.IsExpanded) DisplayItems.AddRange(group.Items);
                }
            }
            _owner.ShowRows(items);
        }
    }

    public class ListViewStyleInfo
    {
        public SelectionStyleInfo SelectionStyle { get; } = new SelectionStyleInfo();
    }

    public class SelectionStyleInfo
    {
        /// <summary>
        /// HoverBackColor is stored, but no row is drawn differently under the mouse, unlike the
        /// library's list, which paints the hovered row in this colour.
        /// </summary>
        public Color HoverBackColor { get; set; }
    }
}

namespace Syncfusion.WinForms.ListView.Events
{
    public class ItemSelectionChangedEventArgs : EventArgs
    {
        public ItemSelectionChangedEventArgs(IList<object> addedItems, IList<object> removedItems)
        {
            AddedItems = addedItems;
            RemovedItems = removedItems;
        }

        public IList<object> AddedItems { get; }
        public IList<object> RemovedItems { get; }
    }

    public class DrawItemEventArgs : EventArgs
    {
        public DrawItemEventArgs(object itemData, string text, Font font, Graphics graphics, Rectangle bounds)
        {
            ItemData = itemData;
            Text = text;
            Style.Font = font;
            Graphics = graphics;
            Bounds = bounds;
        }

        public object ItemData { get; }
        public ItemStyleInfo Style { get; } = new ItemStyleInfo();
        public Graphics Graphics { get; }
        public Rectangle Bounds { get; }
        public bool Handled { get; set; }
        public string Text { get; set; }
        public Image Image { get; set; }
        public ContentAlignment ImageAlignment { get; set; }
    }

    public class ItemStyleInfo
    {
        public Font Font { get; set; }
    }
}

namespace Syncfusion.DataSource
{
    public class GroupDescriptor
    {
        public GroupDescriptor(string propertyName) => PropertyName = propertyName;

        public string PropertyName { get; }
    }

    public class GroupResult
    {
        public GroupResult(object key) => Key = key;

        public object Key { get; }
        public List<object> Items { get; } = new List<object>();
        public bool IsExpanded { get; set; }
    }
}

namespace Syncfusion.DataSource.Extensions
{
    public static class GroupItemsExtensions
    {
        public static List<T> ToList<T>(this List<object> items) => items.Cast<T>().ToList();
    }
}
