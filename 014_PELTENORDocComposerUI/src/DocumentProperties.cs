using PELTENOR.Logging;
using System;

namespace PELTENOR.DocComposer.UI
{
    /// <summary>
    /// Holds the settings of a new document and converts them to and from a QWDocument.
    /// </summary>
    public class DocumentProperties
    {
        private static readonly QWLogger _logger = new QWLogger(typeof(DocumentProperties));

        /// <summary>
        /// Each instance owns its own validator, which Validate passes this instance to.
        /// </summary>
        private readonly DocumentPropertiesValidator _validator = new DocumentPropertiesValidator();

        /// <summary>
        /// The filename of the document in which this addin is running.
        /// </summary>
        public string ApplicationFileName { get; set; }
        /// <summary>
        /// Name of the current view.
        /// </summary>
        public string ViewName { get; set; }
        /// <summary>
        /// Name of the current document.
        /// </summary>
        public string DocumentName { get; set; }
        /// <summary>
        /// If created with <see cref="QWDocumentTypes.Template"/>, then this is the filename
        /// of the document that the template will use.
        /// </summary>
        public string TemplateDocumentPath { get; set; }
        /// <summary>
        /// Where the newly created document will be located.
        /// </summary>
        public string DocumentDefaultOutputPath { get; set; }
        /// <summary>
        /// Determines if this document is new or not.
        /// </summary>
        public bool IsNew { get; set; } = true;
        /// <summary>
        /// The default output type of the newly created document.
        /// </summary>
        public QWDocumentOutputTypes DefaultOutputType { get; set; }
        /// <summary>
        /// Determines if this document includes macros.
        /// </summary>
        public bool MacrosEnabled { get; set; }
        /// <summary>
        /// Type of the newly created document.
        /// </summary>
        public QWDocumentTypes DocumentType { get; set; }
        /// <summary>
        /// The document orientation of each section.
        /// </summary>
        public QWDocumentOrientation Orientation { get; set; }

        /// <summary>
        /// The initial default font before anything has been changed.
        /// </summary>
        public QWFont DefaultFont { get; set; }

        /// <summary>
        /// IsNew starts as true and all other properties keep their defaults until they are set or
        /// FromQWDocument fills them.
        /// </summary>
        public DocumentProperties()
        {

        }

        /// <summary>
        /// Converts this class to a <see cref="QWDocument"/>.
        /// </summary>
        /// <returns></returns>
        public QWDocument ToQWDocument()
        {
            // TemplatePath is set only for the Template type and is null for every other type, so
            // a path left over from an earlier choice never reaches the document. A missing
            // DefaultFont stays null instead of throwing.
            return new QWDocument
            {
                Name = DocumentName,
                Orientation = Orientation,
                ApplicationFileName = ApplicationFileName,
                ApplicationView = ViewName,
                TemplatePath = DocumentType == QWDocumentTypes.Template ?
                               TemplateDocumentPath : null,
                DocumentType = DocumentType,
                DefaultOutputPath = DocumentDefaultOutputPath,
                MacrosEnabled = MacrosEnabled,
                DefaultOutputType = DefaultOutputType,
                IsNew = IsNew,
                DefaultFont = DefaultFont?.Clone()
            };
        }

        /// <summary>
        /// Initializes a new <see cref="DocumentProperties"/> from the given <paramref name="document"/>.
        /// </summary>
        /// <param name="document"></param>
        /// <returns></returns>
        public DocumentProperties FromQWDocument(QWDocument document)
        {
            // Overwrites every property of this instance, TemplatePath included whatever the type,
            // and returns this same instance rather than a new one. A null document throws at the
            // first read.
            ApplicationFileName = document.ApplicationFileName;
            Orientation = document.Orientation;
            ViewName = document.ApplicationView;
            DocumentName = document.Name;
            TemplateDocumentPath = document.TemplatePath;
            DocumentDefaultOutputPath = document.DefaultOutputPath;
            DocumentType = document.DocumentType;
            IsNew = document.IsNew;
            MacrosEnabled = document.MacrosEnabled;
            DefaultOutputType = document.DefaultOutputType;
            DefaultFont = document.DefaultFont?.Clone();

            return this;
        }

        /// <summary>
        /// Validates this <see cref="DocumentProperties"/> with the <see cref="DocumentPropertiesValidator"/>.
        /// </summary>
        /// <returns></returns>
        public ValidationResult Validate()
        {
            _logger.LogDebug("[{name}], Validating document properties", nameof(Validate));

            return _validator.Validate(this);
        }
    }
}
