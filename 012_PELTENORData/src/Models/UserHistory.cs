using PELTENOR.Shared;
using System;
using System.ComponentModel.DataAnnotations;

namespace PELTENOR.Data.Models
{
    /// <summary>
    /// This is the history table for users.
    /// </summary>
    [Obsolete("UserHistory table is obsolete. We now store audit logging in the QWAuditLogsDbContext.")]
    public class UserHistory
    {
        /// <summary>
        /// This is the primary key for the userhistory record
        /// </summary>
        [Key]
        public Guid Id { get; set; } = Uuid.NewUuidV7();

        /// <summary>
        /// Mainly used to find log entries created at the same time.
        /// </summary>
        [Required]
        public Guid ChangeId { get; set; } 

        /// <summary>
        /// The username of the user that was changed. There isn't a way to do
        /// a proper foreign key since both Insert and Deletes don't have records
        /// in the Users table.
        /// </summary>
        [Required]
        public string UserName { get; set; } = null!;

        /// <summary>
        /// The loaded UserID
        /// </summary>
        public int? UserID { get; set; }

        /// <summary>
        /// The type of change that occured against the user in question.
        /// </summary>
        [Required]
        public string ChangeType { get; set; } = null!;

        /// <summary>
        /// When the change occured.
        /// </summary>
        [Required]
        public DateTime ChangedAt { get; set; }

        /// <summary>
        /// Who made the change. Either the logged in person or PELTENOR itself.
        /// </summary>
        [Required]
        public string ChangedBy { get; set; } = null!;

        /// <summary>
        /// The name of the field that changed.
        /// </summary>
        [Required]
        public string ChangedFieldName { get; set; } = null!;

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
        /// The foreign key to the user table. Nulled out if the user is deleted.
        /// </summary>
        public virtual User? User { get; set; }
    }
}
