/*
 * Sends one rule-violation email. RulesViolationNotification.Send opens a database context from
 * the shared connection settings and passes it, with the options, to RulesViolationEmail. It then
 * maps that email's boolean result to an OperationResult and turns any exception into a failure.
 * RulesViolationEmail finds the email rule by RuleIdentifier and stops when the rule is missing or
 * not Enabled. Otherwise it builds the subject, text body and HTML body by running each stored
 * template through ParseNotificationText, with HTML encoding only for the HTML body.
 * HasAnyNotificationEnabled is a separate static check over every rule.
 */
using System;
using System.Linq;
using System.Net;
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
  /// Carries the violation data as preformatted strings; nothing here is parsed or validated until
  /// ParseNotificationText substitutes the values into template placeholders.
  /// </summary>
  public sealed class RulesViolationNotificationOptions
  {
    public string RuleIdentifier { get; set; }
    public string RuleDescription { get; set; }
    public string ApplicationFilePath { get; set; }
    public string ApplicationTitle { get; set; }
    public string VariableName { get; set; }
    public string VariableNo { get; set; }
    public string VariablePosition { get; set; }
    public string Value { get; set; }
    public string RecordDate { get; set; }
    public string RecordTime { get; set; }
    public string TriggerDateTime { get; set; }
    public string UserName { get; set; }
    public string ViewName { get; set; }
    public string USL { get; set; }
    public string UCL { get; set; }
    public string UWL { get; set; }
    public string TGT { get; set; }
    public string LWL { get; set; }
    public string LSL { get; set; }
    public string LCL { get; set; }

    /// <summary>
    /// Perform template replacements for the given text.
    /// </summary>
    /// <param name="templateText"> The template text. </param>
    /// <param name="forHtml"> Whether to encode HTML. </param>
    /// <returns> The parsed text. </returns>
    public string ParseNotificationText(string templateText, bool forHtml = false)
    {
      // A blank or null template gives an empty string, so a rule with no subject or template
      // produces an empty part instead of failing.
      if (string.IsNullOrWhiteSpace(templateText)) { return string.Empty; }

      string rule = RuleIdentifier ?? string.Empty;
      string ruleDescription = RuleDescription ?? string.Empty;
      // A blank ViewName leaves ApplicationTitle unchanged; otherwise, for example, title "Line A"
      // with view "Shift 1" gives "Line A - [Shift 1]".
      string title = string.IsNullOrWhiteSpace(ViewName)
        ? ApplicationTitle
        : (ApplicationTitle ?? string.Empty) + " - [" + ViewName + "]";
      string viewName = ViewName ?? string.Empty;
      string triggeredBy = UserName ?? string.Empty;
      // "WS1\operator" gives user "operator", computer "WS1" and triggeredBy "'operator' on
      // 'WS1'"; "operator" alone gives an empty computer and an unquoted triggeredBy; "A\B\C"
      // keeps only "A" and "B".
      string[] splitName = triggeredBy.Split('\\');
      string userName = splitName.Length > 1 ? splitName[1] : splitName[0];
      string computerName = splitName.Length > 1 ? splitName[0] : string.Empty;
      triggeredBy = string.IsNullOrWhiteSpace(computerName)
        ? userName
        : "'" + userName + "' on '" + computerName + "'";

      // Values built in this method are encoded here. Property values passed straight through are
      // encoded as they are inserted.
      string Encode(string value) => forHtml ? WebUtility.HtmlEncode(value) : value;
      // Encoding runs after triggeredBy is assembled, so its added quotes are encoded along with
      // the names.
      if (forHtml)
      {
        rule = WebUtility.HtmlEncode(rule);
        ruleDescription = WebUtility.HtmlEncode(ruleDescription);
        title = WebUtility.HtmlEncode(title);
        viewName = WebUtility.HtmlEncode(viewName);
        triggeredBy = WebUtility.HtmlEncode(triggeredBy);
        userName = WebUtility.HtmlEncode(userName);
        computerName = WebUtility.HtmlEncode(computerName);
      }

      // Placeholders match regardless of case; each keeps its closing percent sign, so "%RULE%"
      // does not match inside "%RULEDESCRIPTION%". %DATE% and %TIME% take the record date and
      // time, not the trigger time. %VARIABLE% turns underscores into spaces, e.g. "Bore_Diameter"
      // becomes "Bore Diameter".
      return templateText
        .ReplaceIgnoreCase("%RULE%", rule)
        .ReplaceIgnoreCase("%RULEDESCRIPTION%", ruleDescription)
        .ReplaceIgnoreCase("%FILEPATH%", Encode(ApplicationFilePath))
        .ReplaceIgnoreCase("%TITLE%", title)
        .ReplaceIgnoreCase("%VIEW%", viewName)
        .ReplaceIgnoreCase("%VARIABLE%", string.IsNullOrWhiteSpace(VariableName) ? string.Empty : Encode(VariableName.Replace("_", " ")))
        .ReplaceIgnoreCase("%VARIABLENO%", Encode(VariableNo))
        .ReplaceIgnoreCase("%VARIABLEPOSITION%", Encode(VariablePosition))
        .ReplaceIgnoreCase("%VALUE%", Encode(Value))
        .ReplaceIgnoreCase("%DATE%", Encode(RecordDate))
        .ReplaceIgnoreCase("%TIME%", Encode(RecordTime))
        .ReplaceIgnoreCase("%TRIGGERED_AT%", Encode(TriggerDateTime))
        .ReplaceIgnoreCase("%TRIGGERED_BY%", triggeredBy)
        .ReplaceIgnoreCase("%USERNAME%", userName)
        .ReplaceIgnoreCase("%COMPUTER%", computerName)
        .ReplaceIgnoreCase("%UCL%", Encode(UCL))
        .ReplaceIgnoreCase("%LCL%", Encode(LCL))
        .ReplaceIgnoreCase("%USL%", Encode(USL))
        .ReplaceIgnoreCase("%LSL%", Encode(LSL))
        .ReplaceIgnoreCase("%UWL%", Encode(UWL))
        .ReplaceIgnoreCase("%LWL%", Encode(LWL))
        .ReplaceIgnoreCase("%TGT%", Encode(TGT));
    }
  }

  public sealed class RulesViolationNotification
  {
    private static readonly QWLogger _logger = new(typeof(RulesViolationNotification));
    private readonly RulesViolationNotificationOptions _options;

    public RulesViolationNotification(RulesViolationNotificationOptions options)
    {
      _options = options;
    }

    /// <summary>
    /// Checks all rules, not the one in the options, so this can be true while a given rule is
    /// disabled.
    /// </summary>
    public static bool HasAnyNotificationEnabled()
    {
      _logger.LogInfo("[{name}] Checking if any notification rules are enabled.", nameof(HasAnyNotificationEnabled));
      using var dbContext = QWDbContextFactory.Create(SharedConfigOptions.Create().Connections);
      return dbContext.NotificationEmailRuleOptions.Any(r => r.Enabled);
    }

    public OperationResult Send()
    {
      _logger.LogInfo("[{name}] Sending rules violation notification.", nameof(Send));

      try
      {
        // The context stays open until the email's rule lookup and send have returned, then the
        // using declaration disposes it.
        using var dbContext = QWDbContextFactory.Create(SharedConfigOptions.Create().Connections);
        var email = new RulesViolationEmail(dbContext, _options);
        // A false result, whether from a missing or disabled rule or from the channel, becomes
        // NothingToDo with the same message.
        return email.Send() ? OperationResult.Ok("Notification email sent successfully.") : OperationResult.NothingToDo("Notifications are not enabled.");
      }
      catch (Exception ex)
      {
        _logger.LogError(
          ex,
          "[{name}] Error sending rules violation notification for {Rule}.",
          nameof(Send),
          _options.RuleIdentifier);
        // The exception message is appended to the failure text so callers see the cause without
        // the log.
        return OperationResult.Fail("Error sending notification email. " + ex.Message);
      }
    }
  }

  public sealed class RulesViolationEmail
  {
    /// <summary>
    /// The logger instance.
    /// </summary>
    private static readonly QWLogger _logger = new(typeof(RulesViolationEmail));
    private readonly RulesViolationNotificationOptions _options;
    private readonly QWDbContext _context;

    /// <summary>
    /// Initialize a new instance of the <see cref="RulesViolationEmail"/> class.
    /// </summary>
    /// <param name="context"> The database context. </param>
    /// <param name="options"> The notification options. </param>
    public RulesViolationEmail(QWDbContext context, RulesViolationNotificationOptions options)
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
      _logger.LogInfo("[{name}] Sending rules violation email for {Rule}.", nameof(Send), _options.RuleIdentifier);
      // Load email rule options.
      var emailRule = _context.NotificationEmailRuleOptions.Find(_options.RuleIdentifier);

      // Stop if email notifications are disabled.
      if (emailRule is null || !emailRule.Enabled)
      {
        _logger.LogWarning("[{name}] Email notification is not enabled for {Rule}.", nameof(Send), _options.RuleIdentifier);
        // Returning false here means no message is built or sent.
        return false;
      }

      // Process templates and format notification into base options.
      var message = new EmailNotificationMessage
      {
        ToAddress = emailRule.ToAddress,
        FromAddress = emailRule.FromAddress,
        Subject = _options.ParseNotificationText(emailRule.Subject, false),
        TextBody = _options.ParseNotificationText(emailRule.TextTemplate, false),
        HTMLBody = _options.ParseNotificationText(emailRule.HTMLTemplate, true)
      };

      // Send email.
      var emailChannel = new EmailNotificationChannel();
      // The channel's own result is passed back unchanged.
      return emailChannel.Send(message);
    }
  }
}
