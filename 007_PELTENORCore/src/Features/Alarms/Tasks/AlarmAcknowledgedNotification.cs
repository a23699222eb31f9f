using System;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Data;
using PELTENOR.Core.Features.Notifications.Tasks;
using PELTENOR.Data;
using PELTENOR.Data.Models;
using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Alarms.Tasks
{
  /// <summary>
  /// Options for the alarm acknowledged notification email.
  /// </summary>
  public sealed class AlarmAcknowledgedNotificationOptions
  {
    /// <summary>
    /// Perform template replacements for the given text.
    /// </summary>
    /// <param name="templateText"> The template text. </param>
    /// <param name="forHtml"> Whether to encode HTML. </param>
    /// <returns> The parsed text. </returns>
    public string ParseNotificationText(string templateText, bool forHtml = false)
    {
      // A blank or whitespace-only template yields an empty string, so a rule with no subject or
      // body template still builds a message instead of throwing.
      if (string.IsNullOrWhiteSpace(templateText)) { return string.Empty; }

      string ruleId = RuleIdentifier ?? string.Empty;
      string ruleDescription = RuleDescription ?? string.Empty;
      // With no view the title is ApplicationTitle alone and can stay null; with a view it becomes
      // e.g. "Line A - [Shift 2]".
      string title = string.IsNullOrWhiteSpace(ViewName)
        ? ApplicationTitle
        : (ApplicationTitle ?? string.Empty) + " - [" + ViewName + "]";
      string reason = Reason ?? string.Empty;
      string viewName = ViewName ?? string.Empty;
      string triggeredBy = CreatedBy ?? string.Empty;
      string acknowledgedBy = AcknowledgedBy ?? string.Empty;
      string[] splitName = triggeredBy.Split('\\');
      string computerName = splitName.Length > 1 ? splitName[0] : string.Empty;
      string userName = splitName.Length > 1 ? splitName[1] : splitName[0];
      // If nobody is recorded as acknowledging, the triggering user's name is used instead.
      if (string.IsNullOrWhiteSpace(acknowledgedBy)) { acknowledgedBy = userName; }
      // The value is quoted here, before HTML encoding, so the quotes are encoded as well in the
      // HTML body.
      acknowledgedBy = string.IsNullOrWhiteSpace(computerName)
        ? "'" + acknowledgedBy + "'"
        : "'" + acknowledgedBy + "' on '" + computerName + "'";

      // Values built or copied in this method are encoded here. Values passed straight from
      // properties (file path, variable, value, limits, dates) are encoded where they are replaced.
      string Encode(string value) => forHtml ? WebUtility.HtmlEncode(value) : value;
      if (forHtml)
      {
        ruleId = WebUtility.HtmlEncode(ruleId);
        ruleDescription = WebUtility.HtmlEncode(ruleDescription);
        title = WebUtility.HtmlEncode(title);
        viewName = WebUtility.HtmlEncode(viewName);
        acknowledgedBy = WebUtility.HtmlEncode(acknowledgedBy);
        userName = WebUtility.HtmlEncode(userName);
        computerName = WebUtility.HtmlEncode(computerName);
        // The reason is encoded first and line breaks are turned into <br /> after that, so the
        // tags added here stay as markup.
        reason = Regex.Replace(WebUtility.HtmlEncode(reason), "\\r\\n|\\n|\\r", "<br />");
      }

      // Replacements run in this order, so the longer tokens that start the same way
      // (%RULEDESCRIPTION%, %VARIABLENO%, %VARIABLEPOSITION%) only stay intact if
      // ReplaceIgnoreCase matches the full token, delimiters included.
      return templateText
        .ReplaceIgnoreCase("%RULE%", ruleId)
        .ReplaceIgnoreCase("%RULEDESCRIPTION%", ruleDescription)
        .ReplaceIgnoreCase("%FILEPATH%", Encode(ApplicationFilePath))
        .ReplaceIgnoreCase("%TITLE%", title)
        .ReplaceIgnoreCase("%VIEW%", viewName)
        .ReplaceIgnoreCase("%VARIABLE%", string.IsNullOrWhiteSpace(VariableName) ? string.Empty : Encode(VariableName.Replace("_", " ")))
        .ReplaceIgnoreCase("%VARIABLENO%", Encode(VariableNo))
        .ReplaceIgnoreCase("%VARIABLEPOSITION%", Encode(VariablePosition))
        .ReplaceIgnoreCase("%VALUE%", Encode(Value))
        .ReplaceIgnoreCase("%RECORD_DATE%", Encode(RecordDate))
        .ReplaceIgnoreCase("%RECORD_TIME%", Encode(RecordTime))
        .ReplaceIgnoreCase("%TRIGGERED_AT%", Encode(TriggeredAt))
        .ReplaceIgnoreCase("%ACKNOWLEDGED_BY%", acknowledgedBy)
        .ReplaceIgnoreCase("%ACKNOWLEDGED_AT%", Encode(AcknowledgedAt))
        .ReplaceIgnoreCase("%TIME_TO_ACKNOWLEDGE%", Encode(TimeToAcknowledge))
        .ReplaceIgnoreCase("%USERNAME%", userName)
        .ReplaceIgnoreCase("%COMPUTER%", computerName)
        .ReplaceIgnoreCase("%UCL%", Encode(UCL))
        .ReplaceIgnoreCase("%LCL%", Encode(LCL))
        .ReplaceIgnoreCase("%USL%", Encode(USL))
        .ReplaceIgnoreCase("%LSL%", Encode(LSL))
        .ReplaceIgnoreCase("%UWL%", Encode(UWL))
        .ReplaceIgnoreCase("%LWL%", Encode(LWL))
        .ReplaceIgnoreCase("%TGT%", Encode(TGT))
        .ReplaceIgnoreCase("%REASON%", reason);
    }

    /// <summary>
    /// The notification rule identifier.
    /// </summary>
    public string RuleIdentifier { get; set; }

    /// <summary>
    /// The rule description.
    /// </summary>
    public string RuleDescription { get; set; }

    /// <summary>
    /// The PELTENOR application file path.
    /// </summary>
    public string ApplicationFilePath { get; set; }

    /// <summary>
    /// The PELTENOR application title.
    /// </summary>
    public string ApplicationTitle { get; set; }

    /// <summary>
    /// The current/calculated variable name.
    /// </summary>
    public string VariableName { get; set; }

    /// <summary>
    /// The current/calculated variable number.
    /// </summary>
    public string VariableNo { get; set; }

    /// <summary>
    /// The current/calculated variable position.
    /// </summary>
    public string VariablePosition { get; set; }

    /// <summary>
    /// The trigger value.
    /// </summary>
    public string Value { get; set; }

    /// <summary>
    /// The view record date, usually in a user friendly format.
    /// </summary>
    public string RecordDate { get; set; }

    /// <summary>
    /// The view record time.
    /// </summary>
    public string RecordTime { get; set; }

    /// <summary>
    /// The trigger date and time.
    /// </summary>
    public string TriggeredAt { get; set; }

    /// <summary>
    /// The user who triggered the rule.
    /// </summary>
    public string CreatedBy { get; set; }

    /// <summary>
    /// The user who acknowledged the trigger.
    /// </summary>
    public string AcknowledgedBy { get; set; }

    /// <summary>
    /// The acknowledgement date and time.
    /// </summary>
    public string AcknowledgedAt { get; set; }

    /// <summary>
    /// The elapsed time between trigger and acknowledgement.
    /// </summary>
    public string TimeToAcknowledge { get; set; }

    /// <summary>
    /// The view name.
    /// </summary>
    public string ViewName { get; set; }

    /// <summary>
    /// The USL value.
    /// </summary>
    public string USL { get; set; }

    /// <summary>
    /// The UCL value.
    /// </summary>
    public string UCL { get; set; }

    /// <summary>
    /// The UWL value.
    /// </summary>
    public string UWL { get; set; }

    /// <summary>
    /// The TGT value.
    /// </summary>
    public string TGT { get; set; }

    /// <summary>
    /// The LWL value.
    /// </summary>
    public string LWL { get; set; }

    /// <summary>
    /// The LSL value.
    /// </summary>
    public string LSL { get; set; }

    /// <summary>
    /// The LCL value.
    /// </summary>
    public string LCL { get; set; }

    /// <summary>
    /// The acknowledgement reason.
    /// </summary>
    public string Reason { get; set; }
  }

  /// <summary>
  /// Sends alarm acknowledgement notifications.
  /// </summary>
  public sealed class AlarmAcknowledgedNotification
  {
    /// <summary>
    /// Options for a single acknowledgement; the rule identifier selects which email rule and
    /// templates are used.
    /// </summary>
    private static readonly QWLogger _logger = new(typeof(AlarmAcknowledgedNotification));
    private readonly AlarmAcknowledgedNotificationOptions _options;

    /// <summary>
    /// Initializes a new instance of the <see cref="AlarmAcknowledgedNotification"/> class.
    /// </summary>
    /// <param name="notification"> The notification options. </param>
    public AlarmAcknowledgedNotification(AlarmAcknowledgedNotificationOptions notification)
    {
      _options = notification;
    }

    /// <summary>
    /// Check if acknowledgement notifications are enabled for any rule.
    /// </summary>
    /// <returns> Whether any rule is enabled. </returns>
    public static bool HasAnyNotificationEnabled()
    {
      _logger.LogInfo("[{name}] Checking if any notification rules are enabled.", nameof(HasAnyNotificationEnabled));
      // This opens its own short-lived context, so it can be called without an existing database
      // context.
      using var dbContext = QWDbContextFactory.Create(SharedConfigOptions.Create().Connections);
      return dbContext.NotificationEmailRuleOptions.Any(r => r.AcknowledgmentEnabled);
    }

    /// <summary>
    /// Send acknowledgement notifications based on the notification rule and acknowledgement options.
    /// </summary>
    /// <returns> The operation result. </returns>
    public OperationResult Send()
    {
      _logger.LogInfo("[{name}] Sending alarm acknowledgement notification.", nameof(Send));

      try
      {
        using var dbContext = QWDbContextFactory.Create(SharedConfigOptions.Create().Connections);
        // The rule's enabled state is checked here and then again in AlarmAcknowledgedEmail.Send,
        // which can also be used directly with its own context.
        var notificationRule = dbContext.NotificationEmailRuleOptions.Find(_options.RuleIdentifier);
        if (notificationRule is null || !notificationRule.AcknowledgmentEnabled)
        {
          _logger.LogWarning("[{name}] Alarm acknowledgement notification is not enabled for {Rule}.", nameof(Send), _options.RuleIdentifier);
          return OperationResult.NothingToDo("Notifications are not enabled.");
        }

        var email = new AlarmAcknowledgedEmail(dbContext, _options);
        // A false result from the email step is reported as NothingToDo, the same as a disabled
        // rule.
        return email.Send() ? OperationResult.Ok("Notification email sent successfully.") : OperationResult.NothingToDo("Notifications are not enabled.");
      }
      catch (Exception ex)
      {
        _logger.LogError(
          ex,
          "[{name}] Error sending alarm acknowledgement notification for {Rule}.",
          nameof(Send),
          _options.RuleIdentifier);
        // Exceptions from the database or the email channel are logged and returned as a failed
        // result, so the caller never sees them thrown.
        return OperationResult.Fail("Error sending notification email. " + ex.Message);
      }
    }
  }

  /// <summary>
  /// Builds the acknowledgement email from the rule's Acknowledgment* fields and sends it through
  /// the email channel. The caller owns and disposes the context.
  /// </summary>
  public sealed class AlarmAcknowledgedEmail
  {
    /// <summary>
    /// The logger instance.
    /// </summary>
    private static readonly QWLogger _logger = new(typeof(AlarmAcknowledgedEmail));
    private readonly AlarmAcknowledgedNotificationOptions _options;
    private readonly QWDbContext _context;

    /// <summary>
    /// Initialize a new instance of the <see cref="AlarmAcknowledgedEmail"/> class.
    /// </summary>
    /// <param name="context"> The database context. </param>
    /// <param name="options"> The notification options. </param>
    public AlarmAcknowledgedEmail(QWDbContext context, AlarmAcknowledgedNotificationOptions options)
    {
      _context = context;
      _options = options;
    }

    /// <summary>
    /// Check if email notifications are enabled and send the email if enabled.
    /// </summary>
    /// <returns> True if an email was sent, false if notifications are disabled. </returns>
    public bool Send()
    {
      _logger.LogInfo("[{name}] Sending alarm acknowledgement email for {Rule}.", nameof(Send), _options.RuleIdentifier);
      // Find looks up the rule by primary key, which here is the rule identifier.
      var emailRule = _context.NotificationEmailRuleOptions.Find(_options.RuleIdentifier);
      if (emailRule is null || !emailRule.AcknowledgmentEnabled)
      {
        _logger.LogWarning("[{name}] Email alarm acknowledgement notification rule is not enabled for {Rule}.", nameof(Send), _options.RuleIdentifier);
        return false;
      }

      // Process templates and format notification into base options.
      var message = new EmailNotificationMessage
      {
        ToAddress = emailRule.AcknowledgmentToAddress,
        FromAddress = emailRule.AcknowledgmentFromAddress,
        Subject = _options.ParseNotificationText(emailRule.AcknowledgmentSubject, false),
        TextBody = _options.ParseNotificationText(emailRule.AcknowledgmentTextTemplate, false),
        HTMLBody = _options.ParseNotificationText(emailRule.AcknowledgmentHTMLTemplate, true)
      };

      // Send email.
      var emailChannel = new EmailNotificationChannel();
      // Returns whatever the channel reports, so false can mean either a disabled rule or a send
      // that did not go through.
      return emailChannel.Send(message);
    }
  }
}
