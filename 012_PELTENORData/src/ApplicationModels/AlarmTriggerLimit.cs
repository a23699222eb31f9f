using PELTENOR.Shared;
using System;
using System.ComponentModel.DataAnnotations;

namespace PELTENOR.Data.ApplicationModels
{
    /// <summary>
    /// Represents an alarm trigger limit. These are the user block that is in the alarm
    /// rules parameters structure. So for example if you alarm template is using out of spec limits
    /// and you have LowerLimit, LowerWarningLimit, UpperLimit and UpperWarningLimit configured in the
    /// user block then the state of those when an alarm is triggered.
    /// </summary>
    public class AlarmTriggerLimit
    {
        /// <summary>
        /// Alarm trigger limit identifier.
        /// </summary>
        [Key]
        public Guid Id { get; set; } = Uuid.NewUuidV7();
        
        /// <summary>
        /// The alarm trigger that the user is updating.
        /// </summary>
        [Required]
        public Guid AlarmTriggerId { get; set; }

        /// <summary>
        /// The user block limit name.
        /// </summary>
        [Required]
        public string LimitName { get; set; } = null!;

        /// <summary>
        /// The user block limit value.
        /// </summary>
        public string? LimitValue { get; set; }

        /// <summary>
        /// Whether the limit is configured as calculated. When it's false, the value should be ignored.
        /// </summary>
        public bool Calculated { get; set; }

        /// <summary>
        /// The alarm trigger that the user is updating.
        /// </summary>
        public virtual AlarmTrigger? AlarmTrigger { get; set; }
    }
}
