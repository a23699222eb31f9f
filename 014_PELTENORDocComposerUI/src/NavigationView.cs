/*
 * Shows the report's document elements in a list grouped by the Section property (Header, Body,
 * Footer) and keeps that list and the document in step in both directions. The backing list is
 * laid out so that indexes 0, 1 and 2 hold one entry per section, either that section's first
 * element or a "(No Items)" placeholder, with further elements appended after them; adding, moving
 * and deleting all keep that layout. Selecting a row activates its element, and an element that
 * becomes active or is renamed updates the selection or the label. Move and delete requests from
 * the context menu or keyboard first rearrange the backing list, then call the matching operation
 * on the element itself.
 */
using PELTENOR.DocComposer;
using PELTENOR.Logging;
using PELTENOR.Shared;
using Syncfusion.DataSource;
using Syncfusion.DataSource.Extensions;
using Syncfusion.Shared;
using Syncfusion.Tools.Windows;
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.ComponentModel;
using Syncfusion.WinForms.ListView.Events;

namespace PELTENOR.DocComposer.UI
{
    public partial class NavigationView : ComposerAreaControl
    {
        /// <summary>
        /// Backing list bound to ListNavigation; the constructor replaces this initial empty list
        /// with the three section slots.
        /// </summary>
        BindingList<NavigationElement> _navigationElements = new BindingList<NavigationElement>();

        public NavigationView()
        {            
            // Runs first so that ListNavigation exists before ResetDataSource binds to it.
            InitializeComponent();            
            // The order Header, Body, Footer must match the slot indexes 0, 1 and 2 returned by
            // GetSectionGroupHeaderIndex.
            _navigationElements = new BindingList<NavigationElement>()
            {
                new NavigationElement("(No Items)","Header"),
                new NavigationElement("(No Items)","Body"),
                new NavigationElement("(No Items)","Footer")
            };
            ResetDataSource();            
        }

        /// <summary>
        /// Maps a section name, compared case-insensitively, to the index of its slot in
        /// _navigationElements; any other name gives -1, which callers treat as "ignore".
        /// </summary>
        private int GetSectionGroupHeaderIndex(string section)
        {
            switch (section.ToLower())
            {
                case "header":
                    return 0;                    
                case "body":
                    return 1;
                case "footer":
                    return 2;
                default:
                    return -1;                    
            }
        }

        private void ResetDataSource()
        {            
            ListNavigation.DataSource = _navigationElements;
            // Groups rows by each item's Section value; each call adds another descriptor, so this
            // is run only once, from the constructor.
            ListNavigation.View.GroupDescriptors.Add(new GroupDescriptor("Section"));
        }

        /// <summary>
        /// Turns a parent container name into a section: "HeaderElements" gives "Header", and null,
        /// empty or unknown names fall back to "Body".
        /// </summary>
        private string GetTargetSection(string section)
        {
            if (string.IsNullOrEmpty(section))
            {
                return "Body";
            }

            switch (section.ToLower().ToLower())
            {
                case "headerelements":
                    return "Header";
                case "bodyelements":
                    return "Body";
                case "footerelements":
                    return "Footer";
                case "header":
                case "body":
                case "footer":
                    // A bare section name is returned unchanged, keeping its original casing
                    // rather than being normalised.
                    return section;
                default:
                    return "Body";
            }
        }

        /// <summary>
        /// Public entry point: the section comes from the element's parent name, so an element
        /// without a parent lands in Body.
        /// </summary>
        public void AddElement(BaseDocumentElement element)
        {
            AddElement(element, GetTargetSection(element.Parent?.Name));
        }

        /// <summary>
        /// Fills the section's placeholder slot if it is still empty, otherwise appends, and
        /// subscribes to the element's events so later activation and renames reach this view.
        /// </summary>
        private void AddElement(BaseDocumentElement element, string section)
        {
            if (string.IsNullOrEmpty(section)) return;
            var groupHeaderIndex = GetSectionGroupHeaderIndex(section);
            if (groupHeaderIndex == -1) return;
            var newNavigationElement = new NavigationElement(element, section);
            var navigationElement = _navigationElements[groupHeaderIndex];
            // Change notifications are suppressed during the edit so the list view is refreshed
            // once, by ResetBindings below.
            _navigationElements.RaiseListChangedEvents = false;
            try
            {
                // Example: the first Body element replaces the placeholder at index 1; a second
                // Body element is appended at the end of the list.
                if (navigationElement.IsPlaceholder)
                {
                    _navigationElements[groupHeaderIndex] = newNavigationElement;                    
                }
                else
                {                   
                    _navigationElements.Add(newNavigationElement);                    
                }
            }
            finally
            {
                _navigationElements.RaiseListChangedEvents = true;               
            }            
            // ResetBindings only notifies listeners while RaiseListChangedEvents is true, so it
            // runs after the finally block has re-enabled it.
            _navigationElements.ResetBindings();                       
            element.BecomesActive += Element_BecomesActive;
            element.ElementNameChanged += Element_ElementNameChanged;
        }

        /// <summary>
        /// Name is the list's DisplayMember, so the row's text is updated and the list redrawn to
        /// show the new element name.
        /// </summary>
        private void Element_ElementNameChanged(BaseDocumentElement obj)
        {
            var navItem = _navigationElements.FirstOrDefault(el => el.Element == obj);
            if (navItem != null) {
                navItem.Name = obj.ElementName;
                ListNavigation.Refresh();
            }
        }

        /// <summary>
        /// Called by elements
        /// </summary>
        private void Element_BecomesActive(object sender, EventArgs e)
        {
            // Mirrors activation coming from the document: the element's group is expanded so its
            // row can be seen, then the row is selected.
            var element = sender as BaseDocumentElement;
            if (element == null) return; 
            var navItem = _navigationElements.FirstOrDefault(el => el.Element == element);
            if(navItem != null)
            {
                var group = ListNavigation.View.Groups.FirstOrDefault(gr => gr.Key.ToString() == navItem.Section);
                if(group != null)
                {
                    ListNavigation.ExpandGroup(group);
                }

                ListNavigation.SelectedItem = navItem;
            }            
        }

        /// <summary>
        /// Turns a user selection into element activation, and pushes the selection back to the
        /// previous real item when a group header or placeholder is picked.
        /// </summary>
        private void ListNavigation_SelectionChanged(object sender, ItemSelectionChangedEventArgs e)
        {
            // Nothing was added, for example when the selection is cleared, so there is nothing to
            // activate.
            if (e.AddedItems.Count < 1) return;

            NavigationElement oldNavigationElement = null;
            if (e.RemovedItems.Count > 0)
            {
                oldNavigationElement = e.RemovedItems[0] as NavigationElement;
                // A placeholder is never a valid selection to go back to, so a revert clears the
                // selection instead.
                if(oldNavigationElement != null && oldNavigationElement.IsPlaceholder)
                {
                    oldNavigationElement = null;
                }
            }

            NavigationElement newNavigationElement = null;
            if (e.AddedItems.Count > 0)
            {
                newNavigationElement = e.AddedItems[0] as NavigationElement;
                // Added items that are not NavigationElement, such as group header rows, are
                // refused by reverting the selection.
                if (newNavigationElement == null)
                {
                    ListNavigation.SelectedItem = oldNavigationElement;
                    return;
                }
            }
            if (newNavigationElement != null && newNavigationElement.IsPlaceholder )
            {
                ListNavigation.SelectedItem = oldNavigationElement;
                return;
            }
            if (newNavigationElement?.Element == null)
                return;
            // Only an item with a real element reaches this point.
            newNavigationElement.Element.IsActive = true;
        }

        /// <summary>
        /// Placeholders are painted by hand as grey italic text; real elements get a " - " prefix
        /// and an icon whose key matches a name set on the Images list.
        /// </summary>
        private void ListNavigation_DrawItem(object sender, Syncfusion.WinForms.ListView.Events.DrawItemEventArgs e)
        {           
            var navigationItem = e.ItemData as NavigationElement;
            if (navigationItem == null)
            {
                return;
            }
            if (navigationItem.IsPlaceholder || navigationItem.Element == null)
            {
                Color color = Color.Gray;

                Font italicFont = new Font(e.Style.Font, FontStyle.Italic);

                e.Graphics.DrawString(navigationItem.Name, italicFont, new SolidBrush(color),
                    e.Bounds.X + 5, e.Bounds.Y + 5);

                // Marks the item as painted here so the list view skips its own drawing of this
                // row.
                e.Handled = true;
            }
            else
            {
                e.Text = " - " + e.Text;

                // Element types that have no matching case are drawn with the prefix but without
                // an icon.
                switch (navigationItem.Element)
                {
                    case TextDocumentElement:
                        e.ImageAlignment = ContentAlignment.MiddleLeft;
                        e.Image = Images.Images["TextElement"];
                        break;
                    case ImageDocumentElement:
                        e.ImageAlignment = ContentAlignment.MiddleLeft;
                        e.Image = Images.Images["ImageElement"];
                        break;                    
                    case TableDocumentElement:
                        e.ImageAlignment = ContentAlignment.MiddleLeft;
                        e.Image = Images.Images["TableElement"];
                        break;
                    default:
                        break;
                }
            }                            
        }

        /// <summary>
        /// Opens the context menu on a right click over a real element row and selects that row
        /// first, so the menu commands act on it.
        /// </summary>
        private void ListNavigation_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Right)
            {
                return;
            }
            var rowIndex = ListNavigation.GetRowIndexAtPoint(e.Location);
            // The row index counts group header rows too, so it is checked against DisplayItems,
            // the list that includes them.
            if (rowIndex < 0 || rowIndex >= ListNavigation.View.DisplayItems.Count)
                return;
            var navigationElement = ListNavigation.View.DisplayItems[rowIndex] as NavigationElement;
            if (navigationElement == null || navigationElement.Element == null)
            {
                return;
            }
            ListNavigation.SelectedItem = navigationElement;

            // Move items are hidden when the element reports it cannot move; Delete is always
            // offered.
            moveDownToolStripMenuItem.Visible = navigationElement.Element.CanMoveDown();
            moveUpToolStripMenuItem.Visible = navigationElement.Element.CanMoveUp();
            ContextMenuItems.Show(ListNavigation, e.Location);
        }

        private void moveUpToolStripMenuItem_Click(object sender, EventArgs e)
        {
            MoveSelectedNavigationItemUp();
        }

        private void moveDownToolStripMenuItem_Click(object sender, EventArgs e)
        {
            MoveSelectedNavigationItemDown();
        }

        private void deleteToolStripMenuItem_Click(object sender, EventArgs e)
        {
            DeleteSelectedNavigationItem();
        }

        /// <summary>
        /// Keyboard shortcuts: Delete removes the selected item, and Ctrl+Up or Ctrl+Down move it
        /// within its section.
        /// </summary>
        private void ListNavigation_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Delete)
            {
                DeleteSelectedNavigationItem();
            }
            else if (e.Control && e.KeyCode == Keys.Up)
            {
                MoveSelectedNavigationItemUp();
            }
            else if (e.Control && e.KeyCode == Keys.Down)
            {
                MoveSelectedNavigationItemDown();
            }
        }

        /// <summary>
        /// Swaps the selected item with the item displayed just above it in the same section, then
        /// moves the element itself.
        /// </summary>
        private void MoveSelectedNavigationItemUp()
        {
            var selectedItem = ListNavigation.SelectedItem as NavigationElement;
            if (selectedItem?.Element == null) return;
            if (!selectedItem.Element.CanMoveUp())
            {
                return;
            }
            var group = ListNavigation.View.Groups.FirstOrDefault(gr => gr.Key.ToString() == selectedItem.Section);
            if (group == null) return;
            // The group's items come in display order, so neighbours are found here rather than by
            // position in _navigationElements, where other sections' items may sit in between.
            var allItems = group.Items.ToList<NavigationElement>().ToList();
            if (allItems.Count < 2) return;
            var targetSelectedNavigationElement = allItems.FindIndex(el => el.Element == selectedItem.Element);
            // Returns when the item is first in its group (0) or not found (-1).
            if (targetSelectedNavigationElement <= 0)
            {
                return;
            }
            var sourceSelectedNavigationElement = _navigationElements.IndexOf(selectedItem);
            var upperNavigationElement = allItems[targetSelectedNavigationElement - 1];
            int targetUpperNavigationElement = _navigationElements.IndexOf(upperNavigationElement);

            _navigationElements.RaiseListChangedEvents = false;
            try
            {
                // Swapping positions keeps the slot layout: with list [A Header, B Body, C Footer,
                // D Body], moving D up swaps indexes 1 and 3, so D becomes Body's slot entry.
                _navigationElements[targetUpperNavigationElement] = selectedItem;
                _navigationElements[sourceSelectedNavigationElement] = upperNavigationElement;
                // Re-enabled before ResetBindings because the reset notification is only raised
                // while it is true.
                _navigationElements.RaiseListChangedEvents = true;
                _navigationElements.ResetBindings();
            }
            finally
            {
                _navigationElements.RaiseListChangedEvents = true;                
            }
            
            // The backing list is rearranged before the element is moved.
            selectedItem.Element.MoveUp();
            // Selects the moved item again after the rebind.
            ListNavigation.SelectedItem = selectedItem;
        }

        /// <summary>
        /// Same swap as MoveSelectedNavigationItemUp, but with the item displayed just below it;
        /// upperNavigationElement here holds that next item.
        /// </summary>
        private void MoveSelectedNavigationItemDown()
        {
            var selectedItem = ListNavigation.SelectedItem as NavigationElement;
            if (selectedItem?.Element == null) return;
            if (!selectedItem.Element.CanMoveDown())
            {
                return;
            }
            var group = ListNavigation.View.Groups.FirstOrDefault(gr => gr.Key.ToString() == selectedItem.Section);
            if (group == null) return;
            var allItems = group.Items.ToList<NavigationElement>().ToList();
            if (allItems.Count < 2) return;
            var targetSelectedNavigationElement = allItems.FindIndex(el => el.Element == selectedItem.Element);
            // Returns when the item is not found or is already last in its group.
            if (targetSelectedNavigationElement == -1 || targetSelectedNavigationElement == allItems.Count - 1)
            {
                return;
            }
            var sourceSelectedNavigationElement = _navigationElements.IndexOf(selectedItem);
            var upperNavigationElement = allItems[targetSelectedNavigationElement + 1];
            int targetUpperNavigationElement = _navigationElements.IndexOf(upperNavigationElement);

            _navigationElements.RaiseListChangedEvents = false;
            try
            {
                _navigationElements[targetUpperNavigationElement] = selectedItem;
                _navigationElements[sourceSelectedNavigationElement] = upperNavigationElement;
                _navigationElements.RaiseListChangedEvents = true;
                _navigationElements.ResetBindings();
            }
            finally
            {
                _navigationElements.RaiseListChangedEvents = true;
            }

            selectedItem.Element.MoveDown();
            ListNavigation.SelectedItem = selectedItem;
        }

        /// <summary>
        /// Removes the selected item while keeping its section's slot filled, then removes the
        /// element from the document.
        /// </summary>
        private void DeleteSelectedNavigationItem()
        {
            var selectedItem = ListNavigation.SelectedItem as NavigationElement;
            if (selectedItem?.Element == null)  return;
            var groupIndex = GetSectionGroupHeaderIndex(selectedItem.Section);
            if (groupIndex == -1)
                return;
            var sourceSelectedNavigationElement = _navigationElements.IndexOf(selectedItem);
            var targetSelectedNavigationElement = selectedItem;

            // The item sits in its section's slot, so it cannot simply be removed without breaking
            // the index layout.
            if (sourceSelectedNavigationElement == groupIndex) //group header
            {
                _navigationElements.RaiseListChangedEvents = false;
                try
                {
                    var group = ListNavigation.View.Groups.FirstOrDefault(gr => gr.Key.ToString() == selectedItem.Section);
                    if (group == null)
                        return;
                    var allItems = group.Items.ToList<NavigationElement>().ToList();
                    // When the section's only item is deleted, its slot returns to a "(No Items)"
                    // placeholder.
                    if (allItems.Count < 2)
                        _navigationElements[sourceSelectedNavigationElement] = new NavigationElement("(No Items)", selectedItem.Section);
                    else
                    {
                        // Otherwise the group's second displayed item is moved into the slot and
                        // its old position is removed, for example Body [B at 1, D at 3] becomes D
                        // at 1.
                        var nextItem = allItems[1];
                        sourceSelectedNavigationElement = _navigationElements.IndexOf(nextItem);
                        _navigationElements[groupIndex] = nextItem;
                        _navigationElements.RemoveAt(sourceSelectedNavigationElement);
                    }
                    _navigationElements.RaiseListChangedEvents = true;
                    _navigationElements.ResetBindings();
                }
                finally
                {
                    _navigationElements.RaiseListChangedEvents = true;
                }                
            }
            else
            {
                // Items outside the slots can be removed directly, which raises the list's own
                // change notification.
                _navigationElements.Remove(targetSelectedNavigationElement);
            }
            // Runs after the list edit for both branches.
            selectedItem.Element.Remove();
        }

        /// <summary>
        /// Double-clicking a real element opens its edit dialog; group headers and placeholders are
        /// ignored.
        /// </summary>
        private void ListNavigation_DoubleClick(object sender, EventArgs e)
        {
            var selectedItem = ListNavigation.SelectedItem as NavigationElement;

            if (selectedItem?.Element == null)
            {
                return; 
            }
            selectedItem.Element.OpenEditDialog();            
        }
    }
}
