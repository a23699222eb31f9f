/*
 * Entity Framework entity for a numbered variable that is soft-deleted through flags rather than
 * removed, and that owns its alarms.
 */
using Microsoft.EntityFrameworkCore;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using PELTENOR.Shared;

namespace PELTENOR.Data.ApplicationModels
{
    #region "PELTENOR.Lab.Mcfly tables"

    public class ApplicationVariable
    {
        [Required]
        public int VariableNo { get; set; }
        public string Name { get; set; }
        public bool Deleted { get; set; }
        public DateTime? DeletedAtUtc { get; set; }
        public int? DeletedFromVariableNo { get; set; } // The variable number before it was deleted. 

        /// <summary>
        /// The key is set by the initializer at construction, so a new entity has its Id before it
        /// is saved.
        /// </summary>
        [Key]
        public Guid Id { get; set; } = Uuid.NewUuidV7();

        public virtual ICollection<Alarm> Alarms { get; set; } = new List<Alarm>();

    }

    #endregion
}
