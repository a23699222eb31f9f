/*
 * Defines the row objects the audit log grid displays, one class per audit log view, filled by the
 * coordinator from the core query rows. Timestamps hold local time after the coordinator's
 * conversion, and most string properties default to empty text. Property names match the column
 * keys in AuditLogUiFieldMappings, which sorting and filtering look up.
 */
using System;

namespace PELTENOR.UI.WinForms.Features.AuditLogs
{
    public sealed class ReportDocumentRunAuditLogView
    {
        /// <summary>
        /// Holds local time, converted by the coordinator from the stored value.
        /// </summary>
        public DateTime EntryCreatedAt { get; set; }

        public DateTime EventOccurredAt { get; set; }

        public string Application { get; set; } = "";

        public string ApplicationPath { get; set; } = "";

        public string ViewName { get; set; }

        /// <summary>
        /// Nullable, unlike DocumentId, so a run row can carry no run identifier.
        /// </summary>
        public Guid? RunId { get; set; }

        public Guid DocumentId { get; set; }

        public string SourceDocumentName { get; set; } = "";

        public string SourceTemplatePath { get; set; } = "";

        public string OutputDocumentPath { get; set; } = "";

        public string OutputDocumentFileHash { get; set; }

        public string ActorUserName { get; set; } = "";

        public string MachineName { get; set; } = "";

        public string Source { get; set; } = "";
    }

    public sealed class ReportChangeAuditLogView
    {
        public DateTime EntryCreatedAt { get; set; }

        public DateTime EventOccurredAt { get; set; }

        public string Application { get; set; } = "";

        public string ApplicationPath { get; set; } = "";

        public Guid DocumentId { get; set; }

        public Guid ChangeId { get; set; }

        public string ChangeType { get; set; } = "";

        public string SourceDocumentName { get; set; } = "";

        public string DocumentEntity { get; set; } = "";

        public string ActorUserName { get; set; } = "";

        public string MachineName { get; set; } = "";

        public string Source { get; set; } = "";
    }

    public sealed class UserChangeAuditLogView
    {
        public DateTime EntryCreatedAt { get; set; }

        public DateTime EventOccurredAt { get; set; }

        public Guid ChangeId { get; set; }

        public string ChangeType { get; set; } = "";

        public string TargetUserName { get; set; } = "";

        public int TargetUserId { get; set; }

        public string FieldName { get; set; } = "";

        public string OldValue { get; set; }

        public string NewValue { get; set; }

        public string ActorUserName { get; set; } = "";

        public string MachineName { get; set; } = "";

        public string Source { get; set; } = "";
    }

    public sealed class UserLoginAuditLogView
    {
        public DateTime EntryCreatedAt { get; set; }

        public DateTime EventOccurredAt { get; set; }

        public string AuthenticationType { get; set; } = "";

        public string Application { get; set; }

        public string ApplicationPath { get; set; }

        public string ViewName { get; set; }

        public string TargetUserName { get; set; } = "";

        public int TargetUserId { get; set; }

        /// <summary>
        /// Holds the localized Yes or No text rather than a bool; the grid state builder converts
        /// filters on this column back to True or False.
        /// </summary>
        public string Successful { get; set; } = "";

        public string FailureReason { get; set; }

        public string MachineName { get; set; } = "";

        public string Source { get; set; } = "";
    }
}
