using PELTENOR.DocComposer.UI.Controls;
using PELTENOR.Logging;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI
{
    /// <summary>
    /// Handles the logic between the <see cref="DocumentView"/>, <see cref="NavigationView"/> and <see cref="PropertiesView"/>.
    /// Handles the creation of document elements and adds them to the <see cref="DocumentView"/> and <see cref="NavigationView"/>.
    /// <br/>
    /// Adds new document elements to the current section in the <see cref="DocumentView"/>.
    /// <br/>
    /// Updates the <see cref="PropertiesView"/> when a document element is clicked in the <see cref="NavigationView"/> or <see cref="DocumentView"/>.
    /// <br/>
    /// Handles events of document element interactions like changing the name, moving, deletion, etc.
    /// </summary>
    internal class DocumentController
    {
        private readonly DocumentView _document;
        private readonly NavigationView _navigation;
        private readonly PropertiesView _properties;
        private static readonly QWLogger _logger = new QWLogger(typeof(DocumentController));
        public event EventHandler Changed;

        public Form ParentForm => _document.ParentForm;

        /// <summary>
        /// Only the empty-section event is wired here; element events are wired later, when each
        /// element is added through one of the Add methods.
        /// </summary>
        public DocumentController(DocumentView documentView, NavigationView navigationView, PropertiesView propertiesView)
        {
            _document = documentView;
            _navigation = navigationView;
            _properties = propertiesView;

            _document.EmptySectionSelected += Document_EmptySectionSelected;
        }

        /// <summary>
        /// Clicking a section that holds no element leaves nothing to edit, so the properties panel
        /// is cleared instead of still showing the last element.
        /// </summary>
        private void Document_EmptySectionSelected(DocumentView obj)
        {
            _properties.CurrentElement = null;
        }

        public string NewUniqueElementName(string baseName)
        {
            return _document.NewUniqueElementName(baseName);
        }

        /// <summary>
        /// Returns the elements that are inside of the header section of the <see cref="DocumentView"/>.
        /// </summary>
        /// <returns></returns>
        public IReadOnlyList<BaseDocumentElement> GetHeaderElements()
        {
            return _document.GetHeaderElements();
        }

        /// <summary>
        /// Returns the elements that are inside of the body section of the <see cref="DocumentView"/>.
        /// </summary>
        /// <returns></returns>
        public IReadOnlyList<BaseDocumentElement> GetBodyElements()
        {
            return _document.GetBodyElements();
        }

        /// <summary>
        /// Returns the elements that are inside of the footer section of the <see cref="DocumentView"/>.
        /// </summary>
        /// <returns></returns>
        public IReadOnlyList<BaseDocumentElement> GetFooterElements()
        {
            return _document.GetFooterElements();
        }

        /// <summary>
        /// Adds a <see cref="BaseDocumentElement"/> to the currently active section in the <see cref="DocumentView"/> and <see cref="NavigationView"/>.
        /// Initializes the event handling for the <see cref="BaseDocumentElement"/>.
        /// </summary>
        /// <param name="element"></param>
        public void AddElementToCurrentSection(BaseDocumentElement element)
        {
            // The element goes into the current section of the document and into the navigation
            // list, and only then are its handlers attached.
            _document.AddElementToCurrentSection(element);
            _navigation.AddElement(element);

            element.BecomesActive += NewElement_BecomesActive;
            // The element, not the controller, is passed as the sender of Changed. Handlers are
            // attached on every call, so adding the same element twice makes each activation and
            // each property change arrive twice.
            element.PropertyChanged += (s, e) => Changed?.Invoke(element, EventArgs.Empty);
        }

        /// <summary>
        /// Adds a <see cref="BaseDocumentElement"/> to the header section in the <see cref="DocumentView"/> and <see cref="NavigationView"/>.
        /// Initializes the event handling for the <see cref="BaseDocumentElement"/>.
        /// </summary>
        /// <param name="element"></param>
        public void AddHeaderElement(BaseDocumentElement element)
        {
            _document.AddHeaderElement(element);
            _navigation.AddElement(element);

            element.BecomesActive += NewElement_BecomesActive;
            element.PropertyChanged += (s, e) => Changed?.Invoke(element, EventArgs.Empty);
        }

        /// <summary>
        /// Adds a <see cref="BaseDocumentElement"/> to the body section in the <see cref="DocumentView"/> and <see cref="NavigationView"/>.
        /// Initializes the event handling for the <see cref="BaseDocumentElement"/>.
        /// </summary>
        /// <param name="element"></param>
        public void AddBodyElement(BaseDocumentElement element)
        {
            _document.AddBodyElement(element);
            _navigation.AddElement(element);

            element.BecomesActive += NewElement_BecomesActive;
            element.PropertyChanged += (s, e) => Changed?.Invoke(element, EventArgs.Empty);
        }

        /// <summary>
        /// Adds a <see cref="BaseDocumentElement"/> to the footer section in the <see cref="DocumentView"/> and <see cref="NavigationView"/>.
        /// Initializes the event handling for the <see cref="BaseDocumentElement"/>.
        /// </summary>
        /// <param name="element"></param>
        public void AddFooterElement(BaseDocumentElement element)
        {
            _document.AddFooterElement(element);
            _navigation.AddElement(element);

            element.BecomesActive += NewElement_BecomesActive;
            element.PropertyChanged += (s, e) => Changed?.Invoke(element, EventArgs.Empty);
        }

        /// <summary>
        /// Handles the <see cref="BaseDocumentElement.BecomesActive"/> event. Updates the <see cref="PropertiesView"/> with the currently <see cref="BaseDocumentElement"/>.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void NewElement_BecomesActive(object sender, EventArgs e)
        {
            var element = sender as BaseDocumentElement;

            if (sender == null)
            {
                return;
            }

            // Reading ElementName here can assign the control Name as the element name when none
            // is set yet, which raises ElementNameChanged and PropertyChanged during logging.
            _logger.LogDebug("[{name}], Activating element {element}", nameof(NewElement_BecomesActive), element.ElementName);
            _properties.CurrentElement = element;
        }

        /// <summary>
        /// Updates all the cached Images in each <see cref="TableDocumentElement"/>.
        /// This might be necessary after the <see cref="Form"/> of this <see cref="DocumentView"/>
        /// was resized because of the <see cref="DataGridViewTableEditor.WidthPercentage"/>
        /// that needs to scale with a resized or maximized application.
        /// </summary>
        public void UpdateAllImageCells()
        {
            // The using block disposes the freeze scope even when loading an image throws, so the
            // form is never left frozen by this method.
            using (new UiFreezeScope(ParentForm, true))
            {
                // Tables are visited in header, body, then footer order; elements of other types
                // are skipped.
                foreach (TableDocumentElement table in _document.GetHeaderElements()
                    .OfType<TableDocumentElement>()
                    .Concat(_document.GetBodyElements().OfType<TableDocumentElement>()
                    .Concat(_document.GetFooterElements().OfType<TableDocumentElement>())))
                {
                    foreach (DataGridViewRow row in table.GridElement.Rows)
                    {
                        foreach (DataGridViewCell cell in row.Cells)
                        {
                            // Only image cells whose Tag holds a TableCellImageInfo are reloaded;
                            // every other cell keeps its value.
                            if (cell is DataGridViewImageCell imgCell
                                    && cell.Tag is TableCellImageInfo info)
                            {
                                QWDocumentImageHandler handler = new
                                    QWDocumentImageHandler(info.ImagePath,
                                    ComposerDialog.DocumentProperties.ApplicationFileName);
                                // The current column width is passed with the stored width
                                // percentage, so the image is rebuilt for the column's size after
                                // a resize rather than kept from before.
                                imgCell.Value = handler.LoadImageNoLock
                                    (info.WidthPercentage, cell.OwningColumn.Width, 2);
                            }
                        }
                    }
                }
            }
        }
    }
}
