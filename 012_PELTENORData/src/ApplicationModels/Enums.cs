namespace PELTENOR.Data.ApplicationModels
{
    /// <summary>
    /// Contains a list of enums used by the database.
    /// These enums are stored as text in the database.
    /// They are typically used to define the type of data or an option that can be set for a specific entity.
    /// The integer value indicates the display order in the UI.
    /// </summary>
    #region "Enums stored as strings in the database"

    /// <summary>
    /// Enum representing the types of documents that can be created.
    /// This is stored in the Document table in the Documents tables.
    /// 0:QWDocument, 1:WordTemplate
    /// </summary>
    public enum DocumentTypes
    {
        /// <summary>
        /// Stored as text, so renaming a member breaks existing rows while renumbering only changes
        /// UI order.
        /// </summary>
        QWDocument = 0,
        WordTemplate = 1
    }

    /// <summary>
    /// Enum representing the output types for documents.
    /// Converts documents to the format that they were built in.
    /// This is stored in the Document table in the Documents tables.
    /// 0:Word, 1:Pdf
    /// </summary>
    public enum DocumentOutputTypes
    {
        Word = 0,
        Pdf = 1
    }

    /// <summary>
    /// Enum representing the orientation of the document.
    /// This is stored in the Document table in the Documents tables.
    /// 0:Portrait, 1:Landscape
    /// </summary>
    public enum DocumentOrientations
    {
        Portrait = 0,
        Landscape = 1
    }

    /// <summary>
    /// Enum representing the types of actions that can trigger an alarm.
    /// This is stored in the AlarmTriggers table in the Alarms tables.
    /// 0:Commented, 1:Cleared, 2:Acknowledged, 3:Notified, 4:Created, 5:NotificationFailure
    /// </summary>
    public enum AlarmTriggerActionTypes
    {
        /// <summary>
        /// Names are persisted, not numbers; add new actions with the next number and never rename
        /// an existing one.
        /// </summary>
        Commented = 0,
        Cleared = 1,
        Acknowledged = 2,
        Notified = 3,
        Created = 4,
        NotificationFailure = 5,
        Closed = 6,
        // The names the alarm code uses for the same actions.
        Comment = Commented,
        Clear = Cleared,
        Acknowledge = Acknowledged,
        Notification = Notified,
        Trigger = Created,
        NotificationError = NotificationFailure
    }
    #endregion

}
