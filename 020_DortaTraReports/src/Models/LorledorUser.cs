/*
 * Carries a user account's details for reports, either with fixed defaults or copied field by
 * field from a ConfigUser. LevelName turns the authority level into a localized display string.
 */
using System;

using DortaTra.Core;
using Security;

namespace DortaTra.Reports.Models
{
    public class LorledorUser : ILorledorUser
    {
        #region Members

        #region Constructor

        /// <summary>
        /// The defaults describe an enabled account at user level with no id yet (-1), empty
        /// strings instead of nulls, a forced password change, a zero expiry value and a
        /// modification date of DateTime.MinValue.
        /// </summary>
        public LorledorUser()
        {
            AutoLogoutTime = 10;
            Description = string.Empty;
            Enabled = true;
            Id = -1;
            IsNew = false;
            Level = UserAuthorityID.User;
            Name = string.Empty;
            Password = string.Empty;
            PasswordChangeRequired = true;
            PasswordEnabled = true;
            PasswordExpires = 0;
            PasswordModifedOn = DateTime.MinValue;
            Username = string.Empty;
            WasModified = false;
        }

        /// <summary>
        /// Copies each field from the ConfigUser, so both user and its Authority must be non-null,
        /// because Level is read through user.Authority.ID and a null there throws
        /// NullReferenceException.
        /// </summary>
        public LorledorUser(ConfigUser user)
        {
            AutoLogoutTime = user.AutoLogoutTime;
            Description = user.Description;
            Enabled = user.Enabled;
            Id = user.UserID;
            IsNew = user.IsNew;
            Level = user.Authority.ID;
            Name = user.NameFull;
            Password = user.PasswordLogin;
            PasswordChangeRequired = user.PasswordChangeOnLogin;
            PasswordEnabled = user.PasswordEnabled;
            PasswordExpires = user.PasswordExpires;
            PasswordModifedOn = user.PasswordModifyDate;
            Username = user.NameLogin;
            WasModified = user.WasModified;
        }

        #endregion

        #region Accessors

        public int AutoLogoutTime { get; set; }

        public string Description { get; set; }

        public bool Enabled { get; set; }

        public int Id { get; set; }

        public UserAuthorityID Level { get; set; }

        public string LevelName
        {
            get
            {
                // Only the four known levels map to resource strings, with God shown as the
                // super-admin text; any other value, such as a number cast to the enum, gives an
                // empty string instead of throwing.
                switch (Level)
                {
                    case UserAuthorityID.God:
                        return Strings.UserAuthoritySuperAdmin;
                    case UserAuthorityID.Admin:
                        return Strings.UserAuthorityAdmin;
                    case UserAuthorityID.PowerUser:
                        return Strings.UserAuthorityPowerUser;
                    case UserAuthorityID.User:
                        return Strings.UserAuthorityUser;
                    default:
                        return string.Empty;
                }
            }
        }

        public string Name { get; set; }

        public string Password { get; set; }

        public bool PasswordChangeRequired { get; set; }

        public bool PasswordEnabled { get; set; }

        public int PasswordExpires { get; set; }

        public DateTime PasswordModifedOn { get; set; }

        public string Username { get; set; }

        #endregion

        /// <summary>
        /// The second constructor copies this from the source account and the default constructor
        /// sets it to false; nothing else in this class changes it.
        /// </summary>
        public bool IsNew { get; set; }

        public bool WasModified { get; set; }

        #endregion
    }
}
