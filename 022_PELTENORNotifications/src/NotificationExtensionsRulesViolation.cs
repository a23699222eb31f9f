/*
 * Fills %NAME% placeholders in a notification template with values taken from a rule violation.
 * Each value can optionally be HTML-encoded so it can be embedded in an HTML body. Only the
 * substituted values are encoded; the template text itself is left as written.
 */
using PELTENOR.Shared;
using System.Net;


namespace PELTENOR.Notifications
{
    public static class NotificationExtensionsRulesViolation
    {
        public static string ParseNotificationText(this NotificationRulesViolation notification, string templateText, bool forHtml = false)
        {
            // Encoding is applied to each value separately; with forHtml true, a value such as a<b
            // is inserted as a&lt;b.
            string Encode(string value) => forHtml ? WebUtility.HtmlEncode(value) : value;
            // %TITLE% joins the application title and view name, so title Line1 and view Chart
            // give "Line1 - [Chart]", while a blank view name gives the title alone. For
            // %VARIABLE%, underscores become spaces, so VariableName must not be null.
            return templateText
                .ReplaceIgnoreCase("%RULE%", Encode(notification.RuleIdentifier))
                .ReplaceIgnoreCase("%RULEDESCRIPTION%", Encode(notification.RuleDescription))
                .ReplaceIgnoreCase("%FILEPATH%", Encode(notification.ApplicationFilePath))
                .ReplaceIgnoreCase("%TITLE%", Encode(string.IsNullOrWhiteSpace(notification.ViewName) ? notification.ApplicationTitle : $"{notification.ApplicationTitle} - [{notification.ViewName}]"))
                .ReplaceIgnoreCase("%VIEW%", Encode(notification.ViewName))
                .ReplaceIgnoreCase("%VARIABLE%", Encode(notification.VariableName.Replace("_", " ")))
                .ReplaceIgnoreCase("%VARIABLENO%", Encode(notification.VariableNo))
                .ReplaceIgnoreCase("%VARIABLEPOSITION%", Encode(notification.VariablePosition))
                .ReplaceIgnoreCase("%VALUE%", Encode(notification.Value))
                .ReplaceIgnoreCase("%DATE%", Encode(notification.RecordDate))
                .ReplaceIgnoreCase("%TIME%", Encode(notification.RecordTime))
                .ReplaceIgnoreCase("%USERNAME%", Encode(notification.UserName))
                .ReplaceIgnoreCase("%UCL%", Encode(notification.UCL))
                .ReplaceIgnoreCase("%LCL%", Encode(notification.LCL))
                .ReplaceIgnoreCase("%USL%", Encode(notification.USL))
                .ReplaceIgnoreCase("%LSL%", Encode(notification.LSL))
                .ReplaceIgnoreCase("%UWL%", Encode(notification.UWL))
                .ReplaceIgnoreCase("%LWL%", Encode(notification.LWL))
                .ReplaceIgnoreCase("%TGT%", Encode(notification.TGT));
        }

    }
}
