/*
 * Key-value settings table whose primary key is Name, so each setting name occurs once.
 */
using Microsoft.EntityFrameworkCore;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace PELTENOR.Data.ApplicationModels
{
    #region "Settings Database"

    public class Setting
    {
        [Key]
        public string Name { get; set; }
        public string Value { get; set; }
    }

    #endregion
}
