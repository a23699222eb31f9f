/*
 * Holds one navigation entry, with its name and section. It is either backed by a document
 * element, whose name is copied once at construction, or a placeholder with no element.
 */
namespace PELTENOR.DocComposer.UI
{
    public class NavigationElement
    {
        public BaseDocumentElement Element { get; set; }
        public string Name { get; set; }
        public string Section { get; set; }
        public bool IsPlaceholder { get; set; }

        public NavigationElement(BaseDocumentElement element, string section)
        {
            Element = element;
            Name = element.ElementName;
            Section = section;
        }

        public NavigationElement(string name, string section)
        {
            Name = name;
            Section = section;
            IsPlaceholder = true;
        }
    }
}
