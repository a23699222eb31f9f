using PELTENOR.Shared;
using System;
using System.ComponentModel.DataAnnotations;

namespace PELTENOR.Data.AuditLogModels
{
    /// <summary>
    /// Represents a run-through of documents through a calculation procedure or a rule script.
    /// </summary>
    public class DocumentRunAuditLog
    {
        /// <summary>
        /// The ID off the run record.
        /// </summary>
        [Key]
        public long Id { get; set; }

        /// <summary>
        /// A unique identifier for the calculation run for tracking the unique instance of a particular calculation procedure, "OneHour" or a rule script invocation.
        /// 
        /// This id also maps to the DataWarningStateId field in the DataWarningState table.
        /// </summary>
        public Guid? RunId { get; set; } = Uuid.NewUuidV7();

        /// <summary>
        /// The timestamp of when the operation occurred.
        /// </summary>
        [Required]
        public DateTime OccurredAtUtc { get; set; }

        /// <summary>
        /// The name of the user who executed the run.
        /// </summary>
        [Required]
        public string ActorUserName { get; set; } = null!;

        /// <summary>
        /// The source application from where the operation occurred.
        /// </summary>
        [Required]
        public string Source { get; set; } = null!;

        /// <summary>
        /// The application from where the operation was initiated.
        /// </summary>
        [Required]
        public string Application { get; set; } = null!;

        /// <summary>
        /// The unique document identifier.
        /// </summary>
        [Required]
        public Guid DocumentId { get; set; }

        /// <summary>
        /// The node path of the application that initiated the operation.
        /// </summary>
        public string? ApplicationPath { get; set; }

        /// <summary>
        /// The name of the machine that initiated the operation.
        /// </summary>
        public string? MachineName { get; set; }

        /// <summary>
        /// The name of the source document that was scanned.
        /// </summary>
        public string? SourceDocumentName { get; set; }

        /// <summary>
        /// The name of the source template (for a calculation procedure) or source script (for a rule script) that was used to scan the document.
        /// </summary>
        public string? SourceTemplatePath { get; set; }

        /// <summary>
        /// The path to the destination document that was created or updated during the run.
        /// </summary>
        public string? OutputDocumentPath { get; set; }

        /// <summary>
        /// THe name of related view.
        /// </summary>
        public string? ViewName { get; set; }

        /// <summary>
        /// The file hash of the destination document that was created or updated during the run.
        /// </summary>
        public string? OutputDocumentFileHash { get; set; }

        /// <summary>
        /// The auditing record creation date, which is automatically set to the current UTC date-time.
        /// </summary>
        [Required]
        public DateTime CreatedAtUtc { get; set; } = DateTime.UtcNow;
    }
}
