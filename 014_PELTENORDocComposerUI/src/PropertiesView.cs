/*
 * Properties panel that shows the single editor matching the selected document element. Setting
 * CurrentElement hides the empty, text, image and table panels, then shows and docks the one
 * matching the element's type, handing it the element. The table and cell editors share one tab
 * control. A focus request from the cell editor switches to the Cells tab unless the table editor
 * keeps focus. The open-dialog event sends the user to the selected element's own edit dialog.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using PELTENOR.DocComposer.UI.Controls;

namespace PELTENOR.DocComposer.UI
{
    public partial class PropertiesView : ComposerAreaControl
    {
        /// <summary>
        /// Null means nothing is selected, and the empty-actions panel is shown.
        /// </summary>
        private BaseDocumentElement _currentElement;

        public PropertiesView()
        {
            InitializeComponent();

            // Subscribed after InitializeComponent, because that call creates TableCellProperties.
            TableCellProperties.RequestFocus += TableCellProperties_RequestFocus;
        }

        void TableCellProperties_RequestFocus(object sender, EventArgs e)
        {
            // Checked on the calling thread, before anything is marshalled to the control.
            if (TableElementProperties.KeepFocus)
                return;

            this.SafeInvoke(() =>
            {
                // Index 1 is PageCells, the second page added to TableProperties. The early return
                // skips reassigning a tab that is already selected.
                if (TableProperties.SelectedIndex == 1)
                    return;

                TableProperties.SelectedIndex = 1;
            }, true);
        }

        [Browsable(false)]
        public BaseDocumentElement CurrentElement
        {
            get
            {
                return _currentElement;
            }
            set
            {
                // Reference equality, so assigning the same object again does not rebuild or
                // refocus the editors.
                if (ReferenceEquals(_currentElement, value))
                    return;

                // Everything is hidden first, so exactly one panel is visible afterwards.
                EmptyProperties.Visible = false;
                TextElementProperties.Visible = false;
                ImageElementProperties.Visible = false;
                TablePropertiesPanel.Visible = false;
                _currentElement = value;
                switch (_currentElement)
                {
                    case null:
                        EmptyProperties.Dock = DockStyle.Fill;
                        EmptyProperties.Visible = true;
                        break;
                    case TextDocumentElement element:
                        TextElementProperties.Element = element;
                        TextElementProperties.Dock = DockStyle.Fill;
                        TextElementProperties.Visible = true;
                        break;
                    case ImageDocumentElement element:
                        ImageElementProperties.Element = element;
                        ImageElementProperties.Dock = DockStyle.Fill;
                        ImageElementProperties.Visible = true;
                        this.SafeInvoke(() =>
                        {
                            ImageElementProperties.SetFocus();
                        }, true);
                        break;
                    case TableDocumentElement element:
                        TableElementProperties.Element = element;
                        // Both table tabs edit the same element.
                        TableCellProperties.Element = element;
                        TablePropertiesPanel.Dock = DockStyle.Fill; ;
                        TablePropertiesPanel.Visible = true;
                        TableCellProperties.SetFocus(true);
                        this.SafeInvoke(() =>
                        {
                            element.GridElement.Focus();
                        }, true);
                        break;
                    default:
                        // Unknown element types show the empty panel but leave its Dock unchanged,
                        // which is Top from the designer unless the null case already set Fill.
                        EmptyProperties.Visible = true;
                        break;
                }
            }
        }

        /// <summary>
        /// Does nothing for null or other element types. For a table, the selected tab decides
        /// between the cell dialog and the table dialog.
        /// </summary>
        void PropertiesView_ClickOpenDialog(object sender, EventArgs e)
        {
            switch (_currentElement)
            {
                case TextDocumentElement textDocumentElement:
                    textDocumentElement.OpenEditDialog();
                    break;
                case ImageDocumentElement imageDocumentElement:
                    imageDocumentElement.OpenEditDialog();
                    break;
                case TableDocumentElement tableDocumentElement:
                    if (TableProperties.SelectedTab == PageCells)
                        tableDocumentElement.OpenEditCellDialog();
                    else
                        tableDocumentElement.OpenEditDialog();
                    break;
            }
        }
    }
}
