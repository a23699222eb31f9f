using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;

namespace PELTENOR.Data.Models
{
    /// <summary>
    /// Represents a user in the database or security group.
    /// </summary>
    public class User
    {
        /// <summary>
        /// User identifier
        /// </summary>
        [Key]
        public int UserID { get; set; }

        /// <summary>
        /// Username of the user or group
        /// </summary>
        [Required]
        [StringLength(255)]
        public string UserName { get; set; } = null!;

        /// <summary>
        /// The user's password.
        /// </summary>
        [StringLength(255)]
        public string? Password { get; set; }

        /// <summary>
        /// When using a password, this is the salt that is applied to it
        /// to create the to the password hash.
        /// </summary>
        [StringLength(255)]
        public string? PasswordSalt { get; set; }

        /// <summary>
        /// The user's email address.
        /// </summary>
        [EmailAddress]
        public string? Email { get; set; }

        /// <summary>
        /// The user's full name.
        /// </summary>

        [StringLength(255)]
        public string? FullName { get; set; }

        /// <summary>
        /// The domain the user is a part of.
        /// </summary>
        [StringLength(255)]
        public string? Domain { get; set; }
        
        /// <summary>
        /// If the user has been locked via a series of failed password
        /// login attempts.
        /// </summary>
        [Required]
        [DefaultValue(false)]
        public bool IsLocked { get; set; }

        /// <summary>
        /// If the user has been administratively disabled.
        /// </summary>
        [Required]
        [DefaultValue(false)]
        public bool IsDisabled { get; set; }

        

        /// <summary>
        /// The user's roles as a bit flagged enum.
        /// </summary>
        [Required]
        [DefaultValue(0)]
        public int Roles { get; set; }

        /// <summary>
        /// The user's permissions as a bit flagged enum.
        /// </summary>
        [Required]
        [DefaultValue(0)]
        public int Permissions { get; set; }

        /// <summary>
        /// The user's authentication methods allowed, including none.
        /// </summary>
        [Required]
        [DefaultValue(0)]
        public int Authentications { get; set; }

        /// <summary>
        /// The last time the user authenticated successfully.
        /// </summary>
        public DateTime? LastLoginDate { get; set; }

        /// <summary>
        /// When the user needs to update their password. If left null,
        /// the date will never expire.
        /// </summary>
        public DateTime? PasswordExpiryDate { get; set; }
        
        /// <summary>
        /// Custom user data. This can be anything.
        /// </summary>
        public string? UserData { get; set; }

        /// <summary>
        /// When the user was last modified.
        /// </summary>
        public DateTime? LastModifiedDate { get; set; }

        /// <summary>
        /// When the user was created.
        /// </summary>
        public DateTime? CreatedDate { get; set; }

        /// <summary>
        /// The history records for this user.
        /// </summary>
        public virtual ICollection<UserHistory> UserHistories { get; set; } = new List<UserHistory>();
    }
}
