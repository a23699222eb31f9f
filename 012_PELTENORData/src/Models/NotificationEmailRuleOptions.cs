using System.ComponentModel.DataAnnotations;

namespace PELTENOR.Data.Models
{
    /// <summary>
    /// An email rule for a notification
    /// </summary>
    public class NotificationEmailRuleOptions
    {
        /// <summary>
        /// The unique identifier for this rule type.
        /// </summary>
        [Key]
        public string? RuleIdentifier { get; set; }
        
        /// <summary>
        /// Whether the rule is enabled
        /// </summary>
        public bool Enabled { get; set; }

        /// <summary>
        /// From address within the notification email
        /// </summary>
        public string? FromAddress { get; set; }

        /// <summary>
        /// To address within the notification email
        /// </summary>
        public string? ToAddress { get; set; }

        /// <summary>
        /// Subject for the notification email
        /// </summary>
        public string? Subject { get; set; }

        /// <summary>
        /// The template for the HTML email
        /// </summary>
        public string? HTMLTemplate { get; set; }

        /// <summary>
        /// The template for the email when there's no support for HTML emails
        /// </summary>
        public string? TextTemplate { get; set; }

        /// <summary>
        /// Whether the acknowleagementr is enabled
        /// </summary>
        public bool AcknowledgmentEnabled { get; set; }

        /// <summary>
        /// From address for the acknowledgment email
        /// </summary>
        public string? AcknowledgmentFromAddress { get; set; }

        /// <summary>
        /// To address for the acknowledgment email
        /// </summary>
        public string? AcknowledgmentToAddress { get; set; }
        
        /// <summary>
        /// Subject for the acknowledgment email
        /// </summary>
        public string? AcknowledgmentSubject { get; set; }

        /// <summary>
        /// The HTML template for the acknowledgment email and there are HTML emails
        /// </summary>
        public string? AcknowledgmentHTMLTemplate { get; set; }

        /// <summary>
        /// The test template for the acknowledgment email if there's no support for HTML emails
        /// </summary>
        public string? AcknowledgmentTextTemplate { get; set; }

        /// <summary>
        /// Whether there's a requirement for an acknowledgment
        /// </summary>
        public bool RequireAcknowledgment { get; set; }
    }
}
