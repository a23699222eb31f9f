using System.ComponentModel.DataAnnotations;

namespace PELTENOR.Data.Models
{
    /// <summary>
    /// Represents a row fromt the settings table.
    /// </summary>
    public class Setting
    {
        /// <summary>
        /// The name of the setting.
        /// </summary>
        [Key]
        public string Name { get; set; } = null!;

        /// <summary>
        /// The value of the setting.
        /// </summary>
        public string? Value { get; set; }
    }
}
