using System;
using System.ComponentModel.DataAnnotations;

namespace PELTENOR.Data.AuditLogModels
{
    /// <summary>
    /// Represents a document change recorded in the audit log database.
    /// </summary>
    public class DocumentAuditLog
    {
        /// <summary>
        /// The ID of the document change record.
        /// </summary>
        [Key]  // This is the primary key
        public long Id { get; set; }

        /// <summary>
        /// The timestamp of when the change occurred.
        /// </summary>
        [Required]
        public DateTime OccurredAtUtc { get; set; }

        /// <summary>
        /// A grouped identifier to group changes that occurred in the same transaction.
        /// This is useful when a single user performs a single operation that may lead
        /// to multiple records showing changes within the same document (e.g, a master-detail relation).
        /// This allows us to show the complete document state at the point the change was made.
        /// </summary>
        [Required]
        public Guid ChangeId { get; set; }

        /// <summary>
        /// The type of change that occurred: "insert", "update" or "delete".
        /// </summary>
        [Required]
        public string ChangeType { get; set; } = null!;

        /// <summary>
        /// The name of the user who made the change. This is actual target username used for login either by login or Windows NT token.
        /// </summary>
        [Required]
        public string ActorUserName { get; set; } = null!;

        /// <summary>
        /// The source application from where the change occurred.
        /// </summary>
        [Required]
        public string Source { get; set; } = null!;

        /// <summary>
        /// The application from which the change was made.
        /// </summary>
        [Required]
        public string Application { get; set; } = null!;

        /// <summary>
        /// The name of the source document that was edited.
        /// </summary>
        [Required]
        public string SourceDocumentName { get; set; } = null!;

        /// <summary>
        /// The name of the datasource table/entity corresponding to the updated document.
        /// </summary>
        [Required]
        public string DocumentEntity { get; set; } = null!;

        /// <summary>
        /// The unique document identifier.
        /// </summary>
        [Required]
        public Guid DocumentId { get; set; }

        /// <summary>
        /// The node path of the application that made the change.
        /// </summary>
        public string? ApplicationPath { get; set; }

        /// <summary>
        /// The name of the machine that made the change.
        /// </summary>
        public string? MachineName { get; set; }

        /// <summary>
        /// The auditing record creation date, which is automatically set to the current UTC date-time.
        /// </summary>
        [Required]
        public DateTime CreatedAtUtc { get; set; } = DateTime.UtcNow;
    }
}
