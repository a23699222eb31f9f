using System;
using System.ComponentModel.DataAnnotations;

namespace PELTENOR.Data.AuditLogModels
{
    /// <summary>
    /// Represents a login attempt recorded in the audit log database.
    /// </summary>
    public class AuthenticationAuditLog
    {
        /// <summary>
        /// The ID off the login audit record.
        /// </summary>
        [Key]
        public long Id { get; set; }

        /// <summary>
        /// The timestamp of when the login attempt occurred.
        /// </summary>
        [Required]
        public DateTime OccurredAtUtc { get; set; }

        /// <summary>
        /// The type of authentication used for the attempt. This is "password" for username/password logins, or "windows" for Windows authentication logins.
        /// </summary>
        [Required]
        public string AuthenticationType { get; set; } = null!;

        /// <summary>
        /// Indicates whether the login attempt succeeded.
        /// </summary>
        [Required]
        public bool IsSuccessful { get; set; }

        /// <summary>
        /// The name of the user that the login attempt was for. This may be a the logon user informaion (domain/username or username) for Windows authenticated attempts where there is no matching user in PELTENOR audit log or database.
        /// </summary>
        [Required]
        public string TargetUserName { get; set; } = null!;

        /// <summary>
        /// The ID off the successfully authenticated user if they were found in either the database or the audit log.
        /// </summary>
        public int? TargetUserId { get; set; }

        /// <summary>
        /// The reason why the login attempt failed. This is only recorded for unsuccessful login attempts.
        /// </summary>
        public string? FailureReason { get; set; }

        /// <summary>
        /// The name of the machine from where the login was attempted.
        /// </summary>
        [Required]
        public string MachineName { get; set; } = null!;

        /// <summary>
        /// The source application from where the login attempt was initiated.
        /// </summary>
        [Required]
        public string Source { get; set; } = null!;

        /// <summary>
        /// The if given, the name of the application from which the login attempt was initiated.
        /// </summary>
        public string? Application { get; set; }

        /// <summary>
        /// The if given, the path of the application from which the login attempt was initiated.
        /// </summary>
        public string? ApplicationPath { get; set; }

        /// <summary>
        /// The if given, the name of the view from which the login attempt was initiated.
        /// </summary>
        public string? ViewName { get; set; }

        /// <summary>
        /// The auditing record creation date, which is automatically set to the current UTC date-time.
        /// </summary>
        [Required]
        public DateTime CreatedAtUtc { get; set; } = DateTime.UtcNow;
    }
}
