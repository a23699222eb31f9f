/*
 * Holds the in-memory model of a report document: orientation, type, default font and output,
 * template and output paths, and the header, body and footer element lists. QWDocument forwards
 * element reads and additions to a QWDocumentElements instance. That instance keeps the three
 * lists private, exposes them read-only and is serialized with Json.NET through its private
 * fields. QWColor stores an opaque RGB color with a separate empty flag, and QWDocumentInfo
 * carries a subset of the document's descriptive fields.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;

namespace PELTENOR.DocComposer
{
    /// <summary>
    /// An RGB color without alpha. IsEmpty marks "no color" separately from black, because an empty
    /// color still holds 0, 0, 0.
    /// </summary>
    public class QWColor
    {
        private byte _R;
        private byte _G;
        private byte _B;

        public bool IsEmpty { get; private set; }

        public byte R
        {
            get => _R;
            set
            {
                // Assigning the value already held is ignored and leaves IsEmpty as it was, so
                // setting R to 0 on a new empty color keeps it empty. Any other value clears the
                // flag.
                if (value == _R)
                    return;
                _R = value;
                IsEmpty = false;
            }
        }

        public byte G
        {
            get => _G;
            set
            {
                if (value == _G)
                    return;
                _G = value;
                IsEmpty = false;
            }

        }
        public byte B
        {
            get => _B;
            set
            {
                if (value == _B)
                    return;
                _B = value;
                IsEmpty = false;
            }
        }

        public QWColor(System.Drawing.Color color)
        {
            // Any alpha below 255, not only full transparency, makes the color empty and leaves R,
            // G and B at 0.
            if (color.A < 255) // Transparent
            {
                IsEmpty = true;
                return;
            }
            if (color == System.Drawing.Color.Empty)
            {
                IsEmpty = true;
                return;
            }
            R = color.R;
            G = color.G;
            B = color.B;
            IsEmpty = false;
        }

        public QWColor()
        {
            // These assignments match the zero defaults and return early without touching IsEmpty.
            // The flag is set explicitly below.
            R = 0;
            G = 0;
            B = 0;
            IsEmpty = true;
        }

        public QWColor(byte r, byte g, byte b)
        {
            R = r;
            G = g;
            B = b;
            IsEmpty = false;
        }

        /// <summary>
        /// Alpha is always 255, so an empty color comes back as opaque black. IsEmpty has to be
        /// checked to tell the two apart.
        /// </summary>
        public System.Drawing.Color ToColor()
        {
            return System.Drawing.Color.FromArgb(255, R, G, B);
        }
    }

    public class QWDocument
    {
        private QWDocumentElements _documentElements = new QWDocumentElements();
        public bool IsNew { get; set; } = true;
        public IReadOnlyList<IQWDocumentElement> HeaderElements => DocumentElements.HeaderElements;
        public IReadOnlyList<IQWDocumentElement> BodyElements => DocumentElements.BodyElements;
        public IReadOnlyList<IQWDocumentElement> FooterElements => DocumentElements.FooterElements;
        public QWDocumentOrientation Orientation { get; set; }
        public QWDocumentTypes DocumentType { get; set; }
        public QWDocumentOutputTypes DefaultOutputType { get; set; }
        public QWFont? DefaultFont { get; set; }
        public string Name { get; set; } = null!;
        /// <summary>
        /// The name of the application for which this report was designed.
        /// </summary>
        public string ApplicationFileName { get; set; } = null!;
        /// <summary>
        /// The name of the application view for which this report was designed.
        /// </summary>
        public string ApplicationView { get; set; } = null!;
        public string? TemplatePath { get; set; }
        public string? DefaultOutputPath { get; set; }
        public bool MacrosEnabled { get; set; }
        /// <summary>
        /// When the field is null, for example after the setter was given null, the getter puts a
        /// new empty container in its place. The header, body and footer lists read through here
        /// are therefore never null.
        /// </summary>
        public QWDocumentElements DocumentElements
        {
            get
            {
                if (_documentElements == null)
                {
                    _documentElements = new QWDocumentElements();
                }
                return _documentElements;
            }
            set { _documentElements = value; }
        }
        public DateTime LastModifiedUtc { get; set; }

        /// <summary>
        /// Returns a distinct list of all image paths used in the document (headers, body, and footers).
        /// </summary>
        public IReadOnlyList<string> GetAllImagePaths()
        {
            // Only QWImageElement instances with a non-empty ImagePath count, gathered from
            // header, body and footer. Distinct compares exact strings, so "logo.png" and
            // "LOGO.png", or a relative and an absolute path to the same file, are both kept.
            var imagePaths = new List<string>();

            // add distinct image paths from each element type
            foreach (var element in DocumentElements.HeaderElements)
            {
                if (element is QWImageElement imageElement && !string.IsNullOrEmpty(imageElement.ImagePath))
                {
                    imagePaths.Add(imageElement.ImagePath);
                }
            }
            foreach (var element in DocumentElements.BodyElements)
            {
                if (element is QWImageElement imageElement && !string.IsNullOrEmpty(imageElement.ImagePath))
                {
                    imagePaths.Add(imageElement.ImagePath);
                }
            }
            foreach (var element in DocumentElements.FooterElements)
            {
                if (element is QWImageElement imageElement && !string.IsNullOrEmpty(imageElement.ImagePath))
                {
                    imagePaths.Add(imageElement.ImagePath);
                }
            }

            return imagePaths.Distinct().ToList();
        }

        /// <summary>
        /// Null elements are dropped silently here and again inside QWDocumentElements.
        /// </summary>
        public void AddHeaderElement(IQWDocumentElement element)
        {
            if (element == null)
                return;
            DocumentElements.AddHeaderElement(element);
        }

        public void AddBodyElement(IQWDocumentElement element)
        {
            if (element == null)
                return;
            DocumentElements.AddBodyElement(element);
        }

        public void AddFooterElement(IQWDocumentElement element)
        {
            if (element == null)
                return;
            DocumentElements.AddFooterElement(element);
        }
    }

    public class QWDocumentElements
    {
        /// <summary>
        /// Json.NET writes the elements through these private lists. The read-only views below are
        /// ignored, so each element is written only once.
        /// </summary>
        [JsonProperty]
        private readonly List<IQWDocumentElement> _headerElements = [];
        [JsonProperty]
        private readonly List<IQWDocumentElement> _bodyElements = [];
        [JsonProperty]
        private readonly List<IQWDocumentElement> _footerElements = [];

        [JsonIgnore]
        public IReadOnlyList<IQWDocumentElement> HeaderElements => _headerElements;
        [JsonIgnore]
        public IReadOnlyList<IQWDocumentElement> BodyElements => _bodyElements;
        [JsonIgnore]
        public IReadOnlyList<IQWDocumentElement> FooterElements => _footerElements;

        public void AddHeaderElement(IQWDocumentElement element)
        {
            if (element == null)
                return;
            _headerElements.Add(element);
        }

        public void AddBodyElement(IQWDocumentElement element)
        {
            if (element == null)
                return;
            _bodyElements.Add(element);
        }

        public void AddFooterElement(IQWDocumentElement element)
        {
            if (element == null)
                return;
            _footerElements.Add(element);
        }
    }

    /// <summary>
    /// A lighter description of a document that holds a subset of QWDocument's fields and none of
    /// its elements.
    /// </summary>
    public class QWDocumentInfo
    {
        public string Name { get; set; } = null!;
        public string ApplicationView { get; set; } = null!;
        public QWDocumentTypes DocumentType { get; set; }
        public DateTime LastModifiedUtc { get; set; }
        public string? TemplatePath { get; set; }
    }

}
