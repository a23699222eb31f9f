using PELTENOR.Shared;
using System;
using System.ComponentModel.DataAnnotations;

namespace PELTENOR.Data.ApplicationModels
{
    /// <summary>
    /// Represents an alarm trigger action. Users can update the action against an alarm trigger.
    /// An alarm trigger does not need any actions, but it will have to be acknowledged.
    /// </summary>
    public class AlarmTriggerAction
    {
        /// <summary>
        /// Alarm trigger action identifier
        /// </summary>
        [Key]
        public Guid Id { get; set; } = Uuid.NewUuidV7();

        /// <summary>
        /// The alarm trigger that the user is updating.
        /// </summary>
        [Required]
        public Guid AlarmTriggerId { get; set; }

        /// <summary>
        /// The UTC date-time that the update is being made. Useful for sorting the updates.
        /// </summary>
        [Required]
        public DateTime CreatedAtUtc { get; set; }

        /// <summary>
        /// The full name of the user that created the alarm
        /// </summary>
        public string? CreatedBy { get; set; }

        /// <summary>
        /// The type of alarm trigger update.
        /// </summary>
        public string? Type { get; set; }

        /// <summary>
        /// The updated value, depending on the content of "type".
        /// </summary>
        public string? Value { get; set; }


        /// <summary>
        /// The version of QP when this was last saved.
        /// </summary>
        public string? AppSchemaVersion { get; set; }

        /// <summary>
        /// This is the current account name that acknowledged the alarm.
        /// </summary>
        public string? AcknowledgedBy { get; set; }

        /// <summary>
        /// The alarm trigger that the user is updating.
        /// </summary>
        public virtual AlarmTrigger? AlarmTrigger { get; set; }


    }
}
