/*
 * Hosts document elements in three stacked panels (header, body and footer) and tracks which
 * section and which element are current. Adding an element docks it to the top, moves it to child
 * index 0 and subscribes to its activation and removal events. When an element becomes active,
 * every other element is deactivated and its section is highlighted. Switching section, by click
 * or by call, recolours the borders and titles and then keeps the current element inside that
 * section, or raises EmptySectionSelected when the section has no elements.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI
{
    public partial class DocumentView : UserControl
    {
        /// <summary>
        /// Holds the inner panel of elements, not the bordered section panel. The constructor sets
        /// it to the body.
        /// </summary>
        Panel _currentSection;
        /// <summary>
        /// This is null after the current element is removed, or when the current section is empty.
        /// </summary>
        BaseDocumentElement _currentElement;

        public event Action<DocumentView> EmptySectionSelected;

        public DocumentView()
        {
            InitializeComponent();
            SetBodySectionCurrent();
        }

        public IReadOnlyList<BaseDocumentElement> GetHeaderElements()
        {
            return GetElementsFromSection(HeaderElements);
        }

        public IReadOnlyList<BaseDocumentElement> GetBodyElements()
        {
            return GetElementsFromSection(BodyElements);
        }

        public IReadOnlyList<BaseDocumentElement> GetFooterElements()
        {
            return GetElementsFromSection(FooterElements);
        }

        public IReadOnlyList<BaseDocumentElement> GetElementsFromSection(Panel sectionPanel)
        {
            // Top-docked controls stack from the highest child index down, and AddControl puts
            // each new element at index 0. Sorting by descending index therefore gives screen
            // order: adding A then B leaves B=0 and A=1, so the result is [A, B]. Controls that
            // are not document elements are ignored.
            var fromTopToBottom = sectionPanel.Controls.OfType<BaseDocumentElement>().OrderByDescending(sectionPanel.Controls.GetChildIndex).ToList();
            return fromTopToBottom.AsReadOnly();
        }

        /// <summary>
        /// Numbering always starts at 1 and takes the first free number, compared
        /// case-insensitively across all three sections. With "Text (1)" and "text (2)" taken, this
        /// returns "Text (3)". With only "Text (2)" taken, it returns "Text (1)".
        /// </summary>
        public string NewUniqueElementName(string baseName)
        {
            var allElementNames = new List<string>();
            allElementNames.AddRange(GetHeaderElements().Select(e => e.ElementName));
            allElementNames.AddRange(GetBodyElements().Select(e => e.ElementName));
            allElementNames.AddRange(GetFooterElements().Select(e => e.ElementName));

            int counter = 1;
            string newName = $"{baseName} (1)";

            while (allElementNames.Any(x => x.Equals(newName, StringComparison.OrdinalIgnoreCase)))
            {
                counter++;
                newName = $"{baseName} ({counter})";
            }

            return newName;
        }

        public void SetHeaderSectionCurrent() => SetDocumentSectionCurrent(HeaderElements, HeaderControls, LabelHeader);

        public void SetBodySectionCurrent() => SetDocumentSectionCurrent(BodyElements, BodyControls, LabelBody);

        public void SetFooterSectionCurrent() => SetDocumentSectionCurrent(FooterElements, FooterControls, LabelFooter);
        
        /// <summary>
        /// If the current element is in none of the three element panels, the section stays
        /// unchanged.
        /// </summary>
        public void SetElementsDocumentSectionCurrent()
        {
            if (HeaderElements.Controls.Contains(_currentElement))
            {
                SetHeaderSectionCurrent();
            }
            else if (BodyElements.Controls.Contains(_currentElement))
            {
                SetBodySectionCurrent();
            }
            else if (FooterElements.Controls.Contains(_currentElement))
            {
                SetFooterSectionCurrent();
            }
        }

        /// <summary>
        /// The chosen section gets a blue border and title. The other two sections are found by
        /// removing the chosen one from the full lists, then reset to grey.
        /// </summary>
        private void SetDocumentSectionCurrent(Panel elementsContainer, Controls.BorderedPanel sectionPanel, Label sectionTitle)
        {
            _currentSection = elementsContainer;

            sectionPanel.BorderColor = Color.FromArgb(0, 122, 204);
            sectionTitle.ForeColor = Color.White;
            sectionTitle.BackColor = Color.FromArgb(0, 122, 204);
            sectionTitle.Font = new Font(LabelBody.Font, FontStyle.Bold);
            List<Controls.BorderedPanel> inactiveControls = new()
            {
                HeaderControls,
                BodyControls,
                FooterControls,
            };
            inactiveControls.Remove(sectionPanel);
            foreach (var control in inactiveControls)
            {
                control.BorderColor = Color.Gainsboro;
            }
            List<Label> inactiveLabels = new()
            {
                LabelHeader,
                LabelBody,
                LabelFooter,
            };
            inactiveLabels.Remove(sectionTitle);
            foreach (var label in inactiveLabels)
            {
                label.ForeColor = Color.Gray;
                label.BackColor = Color.WhiteSmoke;
                label.Font = new Font(LabelBody.Font, FontStyle.Regular);
            }

            // This must run after _currentSection is assigned, so the check looks at the newly
            // selected section.
            EnsureCurrentElementIsInCurrentSection();
        }       

        /// <summary>
        /// Adds an element to the current section of the document (header, body or footer)
        /// </summary>
        public void AddElementToCurrentSection(BaseDocumentElement element)
        {
            if (_currentSection == null)
            {
                SetBodySectionCurrent();
            }
            // The element is added but not activated, so the current element stays unchanged.
            AddControl(_currentSection, element);
        }

        public void AddHeaderElement(BaseDocumentElement element)
        {
            AddControl(HeaderElements, element);
        }

        public void AddBodyElement(BaseDocumentElement element)
        {
            AddControl(BodyElements, element);
        }

        public void AddFooterElement(BaseDocumentElement element)
        {
            AddControl(FooterElements, element);
        }

        private void AddControl(Control parent, BaseDocumentElement element)
        {
            element.Dock = DockStyle.Top;
            parent.Controls.Add(element);
            // Index 0 places the new element below the existing ones (see GetElementsFromSection).
            parent.Controls.SetChildIndex(element, 0);
            element.BecomesInactive += Element_BecomesInactive;
            element.BecomesActive += Element_BecomesActive;
            element.Removed += Element_Removed;
        }

        private void DeactivateOtherControls()
        {
            DeactivateOtherControls(GetHeaderElements());
            DeactivateOtherControls(GetBodyElements());
            DeactivateOtherControls(GetFooterElements());
        }
       
        private void DeactivateOtherControls(IReadOnlyCollection<BaseDocumentElement> elements)
        {
            // This also returns when _currentElement is null, and in that case every element is
            // deactivated.
            if (elements == null || elements.Count == 0)
            {
                return;
            }
            foreach (var element in elements.Where(element => element != _currentElement))
            {
                element.IsActive = false;
            }
        }

        private void EnsureCurrentElementIsInCurrentSection()
        {
            var currentSectionElements = GetElementsFromSection(_currentSection);
            // An empty section clears the current element, deactivates all elements and tells
            // listeners.
            if (currentSectionElements.Count == 0)
            {
                _currentElement = null;
                DeactivateOtherControls();
                EmptySectionSelected?.Invoke(this);
                return;
            }
            // The current element is already in this section, so the selection is kept.
            if (currentSectionElements.Contains(_currentElement))
            {
                return;
            }
            MakeFirstElementActive(currentSectionElements);
        }

        private void MakeFirstElementActive(IReadOnlyList<BaseDocumentElement> elements)
        {
            if (elements == null || elements.Count < 1)
            {
                return;
            }
            elements[0].IsActive = true;
        }

        private void FooterControls_Click(object sender, EventArgs e)
        {
            SetFooterSectionCurrent();
        }

        private void BodyControls_Click(object sender, EventArgs e)
        {
            SetBodySectionCurrent();
        }

        private void HeaderControls_Click(object sender, EventArgs e)
        {
            SetHeaderSectionCurrent();
        }

        private void Element_Removed(BaseDocumentElement sender, Control parent)
        {
            // The handlers are detached before IsActive is cleared, so Element_BecomesInactive
            // does not run for an element that is about to be disposed.
            sender.BecomesInactive -= Element_BecomesInactive;
            sender.BecomesActive -= Element_BecomesActive;
            sender.Removed -= Element_Removed;

            sender.IsActive = false;
            sender.Dispose();

            // Removing a non-current element leaves the selection as it is. Removing the current
            // one makes the section pick a new current element, or report that it is empty.
            if (sender != _currentElement)
            {
                return;
            }
            _currentElement = null;
            EnsureCurrentElementIsInCurrentSection();
        }

        private void Element_BecomesInactive(object sender, EventArgs e)
        {
            if (!(sender is BaseDocumentElement element))
            {
                return;
            }
            // The element is repainted so that its inactive state shows.
            element.Refresh();
        }

        private void Element_BecomesActive(object sender, EventArgs e)
        {
            _currentElement = sender as BaseDocumentElement;
            if (_currentElement == null)
            {
                return;
            }
            DeactivateOtherControls();
            // Others are deactivated first. The section switch then finds this element already in
            // its section and keeps it, and the element is scrolled into view.
            SetElementsDocumentSectionCurrent();
            (_currentElement.Parent as Panel)?.ScrollControlIntoView(_currentElement);
        }
    }
}
