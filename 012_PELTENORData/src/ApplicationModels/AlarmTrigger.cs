using PELTENOR.Shared;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace PELTENOR.Data.ApplicationModels
{
    /// <summary>
    /// Represents an alarm trigger, which is a record when an alarm is triggered.
    ///
    /// As the user performs actions against the alarm trigger the data is propagated
    /// out the AlarmTriggerAction and AlarmTriggerLimit tables.
    /// </summary>
    public class AlarmTrigger
    {
        /// <summary>
        /// Alarm trigger identifier
        /// </summary>
        [Key]
        public Guid Id { get; set; } = Uuid.NewUuidV7();

        /// <summary>
        /// The alarm which has been triggered.
        /// </summary>
        [Required]
        public Guid AlarmId { get; set; }

        /// <summary>
        /// The View Name that needs to be navigated to when the alarm trigger is clicked.
        ///
        /// This is useful for starting new lead logs, etc.
        /// </summary>
        public string? ViewName { get; set; }

        /// <summary>
        /// If the record being triggered against is a logsheet, this is the datetime of the record.
        /// </summary>
        public DateTime? LogsheetRecordKey { get; set; }

        /// <summary>
        /// Whether a user should acknowledge this alarm trigger.
        /// </summary>
        public bool RequireAcknowledgement { get; set; }

        /// <summary>
        /// The last value that was updated.
        /// </summary>
        public string? LastValue { get; set; }

        /// <summary>
        /// The alarm.
        /// </summary>
        public virtual Alarm? Alarm { get; set; }

        /// <summary>
        /// Actions taken upon the alarm Trigger.
        /// </summary>
        public virtual ICollection<AlarmTriggerAction> AlarmTriggerActions { get; set; } = new List<AlarmTriggerAction>();

        /// <summary>
        /// The limits at the time the alarm was triggered.
        /// </summary>
        public virtual ICollection<AlarmTriggerLimit> AlarmTriggerLimits { get; set; } = new List<AlarmTriggerLimit>();
    }
}
