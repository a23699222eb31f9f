using Microsoft.EntityFrameworkCore;
using PELTENOR.Shared;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace PELTENOR.Data.ApplicationModels
{
    #region "PELTENOR.Documents tables"

    /// <summary>
    /// Represents a document record including its type, metadata, and computed identifiers.
    /// </summary>
    public class Document
    {
        /// <summary>
        /// The unique identifier for this record.
        /// </summary>
        [Key]
        public Guid DocumentId { get; set; } = Uuid.NewUuidV7();
        [Required]
        public string Name { get; set; }
        [Required]
        public DocumentTypes DocumentType { get; set; }
        public string ViewName { get; set; }
        public string Description { get; set; }
        public string DefaultOutputPath { get; set; }
        public DocumentOutputTypes DefaultOutputType { get; set; }
        public DocumentOrientations Orientation { get; set; }
        public bool MacrosEnabled { get; set; }
        public string DefaultFontJson { get; set; }
        public virtual DocumentDefinitionDetail DocumentDefinitionDetail { get; set; }
        public virtual DocumentTemplateDetail DocumentTemplateDetail { get; set; }
        public virtual ICollection<DocumentHistory> DocumentHistories { get; set; } = new List<DocumentHistory>();
        public virtual ICollection<DocumentRunHistory> DocumentRunHistories { get; set; } = new List<DocumentRunHistory>();
    }

    /// <summary>
    /// This object is used when duplicating a document.
    /// </summary>
    public class DocumentCloner
    {
        /// <summary>
        /// Read only in Clone; the source document is never changed.
        /// </summary>
        private readonly Document _sourceDocument;

        /// <summary>
        /// Create a new DocumentCloner
        /// </summary>
        /// <param name="sourceDocument">The document to clone</param>
        /// <exception cref="ArgumentNullException"></exception>
        public DocumentCloner(Document sourceDocument)
        {
            _sourceDocument = sourceDocument ?? throw new ArgumentNullException(nameof(sourceDocument));
        }

        /// <summary>
        /// Clones a copy of this document.
        /// </summary>
        /// <returns>Returns a new document with a new unique Id</returns>
        public Document Clone()
        {
            // Histories are not copied and DocumentId is left to its initializer, so the clone
            // starts with a fresh key and an empty edit and run history.
            var document = new Document
            {
                Name = _sourceDocument.Name,
                DocumentType = _sourceDocument.DocumentType,
                ViewName = _sourceDocument.ViewName,
                Description = _sourceDocument.Description,
                DefaultOutputPath = _sourceDocument.DefaultOutputPath,
                DefaultOutputType = _sourceDocument.DefaultOutputType,
                MacrosEnabled = _sourceDocument.MacrosEnabled,
                Orientation = _sourceDocument.Orientation,
                DefaultFontJson = _sourceDocument.DefaultFontJson

            };

            // Only the detail matching the source is copied; a document with neither detail gets a
            // clone with neither.
            if (_sourceDocument.DocumentDefinitionDetail != null)
            {
                // DocumentId is read from the new document's generated key, so the detail points
                // at the clone, never at the source.
                document.DocumentDefinitionDetail = new DocumentDefinitionDetail
                {
                    DocumentId = document.DocumentId,
                    DocumentJson = _sourceDocument.DocumentDefinitionDetail.DocumentJson
                };
            }

            // Only the path is copied, so the clone and the source share one template file on
            // disk.
            if (_sourceDocument.DocumentTemplateDetail != null)
            {
                document.DocumentTemplateDetail = new DocumentTemplateDetail
                {
                    DocumentId = document.DocumentId,
                    TemplatePath = _sourceDocument.DocumentTemplateDetail.TemplatePath,
                };
            }

            return document;
        }
    }

    /// <summary>
    /// Holds the detailed design of a Document that the user has created using our document designer
    /// </summary>
    public class DocumentDefinitionDetail
    {
        /// <summary>
        /// The detail shares its key with its Document, making it a one-to-one dependent row rather
        /// than a separate entity.
        /// </summary>
        [Key]
        public Guid DocumentId { get; set; }
        [Required]
        public string DocumentJson { get; set; }
        public virtual Document Document { get; set; }
    }

    /// <summary>
    /// Stores the path to a Microsoft word template that the user has updated with place holders 
    /// for generating a document.
    /// </summary>
    public class DocumentTemplateDetail
    {
        /// <summary>
        /// Same shared-key one-to-one pattern as DocumentDefinitionDetail.
        /// </summary>
        [Key]
        public Guid DocumentId { get; set; }
        [Required]
        public string TemplatePath { get; set; }
        public virtual Document Document { get; set; }
    }

    /// <summary>
    /// Represents a document edit history record including which document was edited and who made the changes.
    /// </summary>
    [Obsolete("DocumentHistory table is obsolete. We now store audit logging in the QWAuditLogsDbContext.",false)]
    public class DocumentHistory
    {
        [Key]
        public Guid Id { get; set; } = Uuid.NewUuidV7();
        /// <summary>
        /// Nullable so history rows can outlive the document they describe; SourceDocumentName
        /// keeps the name at that time.
        /// </summary>
        public Guid? DocumentId { get; set; }
        [Required]
        public string SourceDocumentName { get; set; }
        [Required]
        public DateTime CreatedDateUtc { get; set; }
        [Required]
        public string CreatedBy { get; set; }
        [Required]
        public string CreatedOnComputer { get; set; }
        [Required]
        public string Action { get; set; }
        public virtual Document Document { get; set; }
    }

    /// <summary>
    /// Represents a document execution history record including which document was run and when it was run.
    /// </summary>
    [Obsolete("DocumentRunHistory table is obsolete. We now store audit logging in the QWAuditLogsDbContext.", false)]
    public class DocumentRunHistory
    {
        [Key]
        public Guid Id { get; set; } = Uuid.NewUuidV7();
        /// <summary>
        /// Nullable for the same reason as in DocumentHistory; the Source fields record what was
        /// run.
        /// </summary>
        public Guid? DocumentId { get; set; }
        public string SourceDocumentName { get; set; }
        public string SourceTemplatePath { get; set; }
        public string OutputDocumentPath { get; set; }
        public string User { get; set; }
        public string ComputerName { get; set; }
        public DateTime RunDateUtc { get; set; }
        public virtual Document Document { get; set; }
    }

    #endregion
}
