using PELTENOR.Shared;


namespace PELTENOR.Notifications
{
    public static class NotificationExtensionsRulesViolation
    {
        public static string ParseNotificationText(this NotificationRulesViolation notification, string templateText)
        {
            return templateText
                .ReplaceIgnoreCase("%RULE%", notification.RuleIdentifier)
                .ReplaceIgnoreCase("%RULEDESCRIPTION%", notification.RuleDescription)
                .ReplaceIgnoreCase("%FILEPATH%", notification.ApplicationFilePath)
                .ReplaceIgnoreCase("%TITLE%", string.IsNullOrWhiteSpace(notification.ViewName) ? notification.ApplicationTitle : $"{notification.ApplicationTitle} - [{notification.ViewName}]")
                .ReplaceIgnoreCase("%VIEW%", notification.ViewName)
                .ReplaceIgnoreCase("%VARIABLE%", notification.VariableName.Replace("_", " "))
                .ReplaceIgnoreCase("%VARIABLENO%", notification.VariableNo)
                .ReplaceIgnoreCase("%VARIABLEPOSITION%", notification.VariablePosition)
                .ReplaceIgnoreCase("%VALUE%", notification.Value)
                .ReplaceIgnoreCase("%DATE%", notification.RecordDate)
                .ReplaceIgnoreCase("%TIME%", notification.RecordTime)
                .ReplaceIgnoreCase("%USERNAME%", notification.UserName)
                .ReplaceIgnoreCase("%UCL%", notification.UCL)
                .ReplaceIgnoreCase("%LCL%", notification.LCL)
                .ReplaceIgnoreCase("%USL%", notification.USL)
                .ReplaceIgnoreCase("%LSL%", notification.LSL)
                .ReplaceIgnoreCase("%UWL%", notification.UWL)
                .ReplaceIgnoreCase("%LWL%", notification.LWL)
                .ReplaceIgnoreCase("%TGT%", notification.TGT);
        }

    }
}
