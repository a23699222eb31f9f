using PELTENOR.Shared;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace PELTENOR.Data.ApplicationModels
{
    /// <summary>
    /// Represents an alarm in QP.
    /// </summary>
    public class Alarm
    {
        /// <summary>
        /// Alarm identifier
        /// </summary>
        [Key]
        public Guid Id { get; set; } = Uuid.NewUuidV7();

        /// <summary>
        /// The alarm rule name.
        /// </summary>
        [Required]
        public string RuleName { get; set; } = null!;

        /// <summary>
        /// The UTC date-time that the alarm was created.
        /// </summary>
        [Required]
        public DateTime CreatedAtUtc { get; set; } = DateTime.UtcNow;

        /// <summary>
        /// The full name of the user that created the alarm.
        /// </summary>
        [Required]
        public string CreatedBy { get; set; } = null!;

        /// <summary>
        /// A view or dashboard where users are navigated to when the alarm is triggered.
        /// </summary>
        public string? TargetViewName { get; set; }


        /// <summary>
        /// Whether a user should acknowledge the alarm trigger.
        /// </summary>
        public bool RuleRequireAcknowledgement { get; set; }


        /// <summary>
        /// If the alarm has been triggered by a calculation that has a CalculationRunID, then this is the ID
        /// of that calculation run.
        /// </summary>
        public Guid? CalculationRunId { get; set; }


        /// <summary>
        /// The ID of the application variable that was watched.
        /// </summary>
        public Guid ApplicationVariableId { get; set; }

        /// <summary>
        /// The application variable that was watched.
        /// </summary>
        public virtual ApplicationVariable? ApplicationVariable { get; set; }

        /// <summary>
        /// The list of alarm triggers.
        /// </summary>
        public virtual ICollection<AlarmTrigger> AlarmTriggers { get; set; } = new List<AlarmTrigger>();

    }
}
