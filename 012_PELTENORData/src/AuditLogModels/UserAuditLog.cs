using System;
using System.ComponentModel.DataAnnotations;

namespace PELTENOR.Data.AuditLogModels
{
    /// <summary>
    /// Represents a change recorded in the audit log database.
    /// </summary>
    public class UserAuditLog
    {
        /// <summary>
        /// The ID of the audit record.
        /// </summary>
        [Key]
        public long Id { get; set; }

        /// <summary>
        /// The timestamp of when the change occurred.
        /// </summary>
        [Required]
        public DateTime OccurredAtUtc { get; set; }

        /// <summary>
        /// A grouped identifier to group changes that occurred in the same transaction.
        /// This is useful when a single user performs a single operation that led
        /// to multiple records showing changes (e.g., a master-detail entity).
        /// </summary>
        [Required]
        public Guid ChangeId { get; set; }

        /// <summary>
        /// The type of change that occurred: "insert", "update" or "delete".
        /// </summary>
        [Required]
        public string ChangeType { get; set; } = null!;

        /// <summary>
        /// The name of the user that was changed. There isn't a way to do
        /// a proper foreign key since both Insert and Deletes don't have records
        /// in the Users table.
        /// </summary>
        [Required]
        public string TargetUserName { get; set; } = null!;

        /// <summary>
        /// The loaded UserID, if applicable.
        /// </summary>
        public int? TargetUserId { get; set; }

        /// <summary>
        /// The name of the user who made the change.
        /// </summary>
        [Required]
        public string ActorUserName { get; set; } = null!;

        /// <summary>
        /// The name of the field that changed.
        /// </summary>
        [Required]
        public string FieldName { get; set; } = null!;

        /// <summary>
        /// The old value. This will always be null unless the ChangeType is an Update.
        /// </summary>
        public string? OldValue { get; set; }

        /// <summary>
        /// The new value. This will always be null unless the ChangeType is an Insert or
        /// an Update.
        /// </summary>
        public string? NewValue { get; set; }

        /// <summary>
        /// The name of the machine that made the change.
        /// </summary>
        [Required]
        public string MachineName { get; set; } = null!;

        /// <summary>
        /// The source application from where the change occurred.
        /// </summary>
        [Required]
        public string Source { get; set; } = null!;

        /// <summary>
        /// The auditing record creation date, which is automatically set to the current UTC date-time.
        /// </summary>
        [Required]
        public DateTime CreatedAtUtc { get; set; } = DateTime.UtcNow;
    }
}
