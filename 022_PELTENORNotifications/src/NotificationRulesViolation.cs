/*
 * Values of one rule violation, all kept as strings, ready to be inserted into templates. Each
 * property has a matching placeholder, for instance USL for %USL% and ViewName for %VIEW%, and
 * %TITLE% combines ApplicationTitle with ViewName.
 */
namespace PELTENOR.Notifications
{
    public class NotificationRulesViolation
    {
        public string RuleIdentifier { get; set; }
        public string RuleDescription { get; set; }
        public string ApplicationFilePath { get; set; }
        public string ApplicationTitle { get; set; }
        /// <summary>
        /// Must not be null, because placeholder filling replaces its underscores.
        /// </summary>
        public string VariableName { get; set; }
        public string VariableNo { get; set; }
        public string VariablePosition { get; set; }
        public string Value { get; set; }
        public string RecordDate { get; set; }
        public string RecordTime { get; set; }
        public string UserName { get; set; }
        public string ViewName { get; set; }
        public string USL { get; set; }
        public string UCL { get; set; }
        public string UWL { get; set; }
        public string TGT { get; set; }
        public string LWL { get; set; }
        public string LSL { get; set; }
        public string LCL { get; set; }
    }
}
