/*
 * Wraps a User for editing. Most setters write straight into the wrapped User and raise change
 * notices, while Password and PasswordConfirmation stay in this object until SetPassword copies a
 * value across. The validators returned by GetValidators check that the username is present and
 * unique among the optional shared users list. For local accounts they also check that a password
 * exists and that the typed pair matches. Setting Level stores the new level first and then asks
 * the User to reset its permissions.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using ApexZDriver.v101.Concretes;
using QuaveTix.Helpers;

namespace QuaveTix.ViewModels.Users
{
    /// <summary>
    /// Wraps one instrument User for the users panel and the user dialogs. The list of users, when
    /// given, is used to keep usernames unique.
    /// </summary>
    public class UserViewModel : ValidationViewModel, IUserViewModel
    {
        /// <summary>
        /// May be null when no list is given; the username check then finds no clash, because the
        /// Any result falls back to false.
        /// </summary>
        private readonly ObservableCollection<IUserViewModel> users;
        private bool isLoggedInUser;
        private string password;
        private string passwordConfirmation;

        public UserViewModel(User user, ObservableCollection<IUserViewModel> users = null)
        {
            this.User = user;
            this.users = users;
        }

        public User User { get; }

        public int? UserNumber => this.User.userNumber;

        public string AccountType
        {
            get { return this.User.accountType; }
            set
            {
                // The comparison is ordinal, so a change of case alone, such as "Local" to
                // "local", counts as a change.
                if (string.Equals(this.User.accountType, value, StringComparison.Ordinal)) return;
                this.User.accountType = value;
                this.OnPropertyChanged("AccountType");
                // AccountType, Password and PasswordConfirmation are the values PasswordValidator
                // reads, and each of their setters also raises "Item", the name .NET gives an
                // indexer, so anything bound through one reads it again.
                this.OnPropertyChanged("Item");
            }
        }

        public string Username
        {
            get { return this.User.userName; }
            set
            {
                if (string.Equals(this.User.userName, value, StringComparison.Ordinal)) return;
                this.User.userName = value;
                this.OnPropertyChanged("Username");
            }
        }

        public string FirstName
        {
            get { return this.User.name?.first; }
            set
            {
                // The name part is created on first write, and the notice is raised even when the
                // value is unchanged, since there is no equality check.
                if (this.User.name == null) this.User.name = new UserName();
                this.User.name.first = value;
                this.OnPropertyChanged("FirstName");
            }
        }

        public string LastName
        {
            get { return this.User.name?.last; }
            set
            {
                if (this.User.name == null) this.User.name = new UserName();
                this.User.name.last = value;
                this.OnPropertyChanged("LastName");
            }
        }

        /// <summary>
        /// The user level (UserLevel.Level); changing it resets the permissions to the level's.
        /// </summary>
        public int? Level
        {
            get { return this.User.level; }
            set
            {
                // Nullable comparison: null equals null, while null against a number counts as a
                // change.
                if (this.User.level == value) return;
                this.User.level = value;
                this.User.SetPermisons();
                this.OnPropertyChanged("Level");
            }
        }

        public IEnumerable<UserLevel> UserLevels => UserLevel.UserLevels;

        /// <summary>
        /// A local account at the administrator level, which can still log in when the network
        /// directory cannot be reached.
        /// </summary>
        public bool IsLocalAdmin => this.AccountType == "local" && this.User.level == UserLevel.UserLevelAdministrator.Level;

        public bool IsLoggedInUser
        {
            get { return this.isLoggedInUser; }
            set
            {
                if (this.isLoggedInUser == value) return;
                this.isLoggedInUser = value;
                this.OnPropertyChanged("IsLoggedInUser");
            }
        }

        /// <summary>
        /// The password being typed; it reaches the user only through SetPassword.
        /// </summary>
        public string Password
        {
            get { return this.password; }
            set
            {
                if (string.Equals(this.password, value, StringComparison.Ordinal)) return;
                this.password = value;
                this.OnPropertyChanged("Password");
                this.OnPropertyChanged("Item");
            }
        }

        public string PasswordConfirmation
        {
            get { return this.passwordConfirmation; }
            set
            {
                if (string.Equals(this.passwordConfirmation, value, StringComparison.Ordinal)) return;
                this.passwordConfirmation = value;
                this.OnPropertyChanged("PasswordConfirmation");
                this.OnPropertyChanged("Item");
            }
        }

        /// <summary>
        /// An empty password is refused. The instrument keeps no salt, so updateSalt changes
        /// nothing more.
        /// </summary>
        public bool SetPassword(string newPassword, bool updateSalt = false)
        {
            if (string.IsNullOrEmpty(newPassword)) return false;
            // The typed Password and PasswordConfirmation are left as they are after the copy.
            this.User.password = newPassword;
            return true;
        }

        protected string UsernameValidator()
        {
            if (string.IsNullOrEmpty(this.Username))
            {
                return "Username is required.";
            }

            // The entry being checked is skipped by reference, and so is any entry sharing its
            // UserNumber. Names compare without case, so "Ann" clashes with "ann". Two entries
            // whose UserNumbers are both null are never compared with each other.
            var taken = this.users?.Any(u => !ReferenceEquals(u, this) && u.UserNumber != this.UserNumber &&
                                             string.Equals(u.Username, this.Username, StringComparison.OrdinalIgnoreCase)) ?? false;
            return taken ? "The username \"" + this.Username + "\" is already used." : string.Empty;
        }

        /// <summary>
        /// Only local accounts have a password here; a new one must be entered and confirmed.
        /// </summary>
        protected string PasswordValidator()
        {
            if (this.AccountType != "local")
            {
                return string.Empty;
            }

            // A password already stored in the User satisfies this, so an existing local user may
            // leave both boxes blank.
            if (string.IsNullOrEmpty(this.User.password) && string.IsNullOrEmpty(this.Password))
            {
                return "Password is required.";
            }

            // Null counts as empty, so an untouched confirmation matches an untouched password,
            // while "abc" against "abd" fails.
            return string.Equals(this.Password ?? string.Empty, this.PasswordConfirmation ?? string.Empty, StringComparison.Ordinal)
                ? string.Empty
                : "The passwords must match.";
        }

        protected override Dictionary<string, KeyValuePairMutable<bool, Func<string>>> GetValidators()
        {
            // Each key names the property whose errors the validator reports; "ViewIsValid" uses
            // the base class's ViewValidator.
            return new Dictionary<string, KeyValuePairMutable<bool, Func<string>>>
            {
                { "Username", new KeyValuePairMutable<bool, Func<string>>(true, UsernameValidator) },
                { "Password", new KeyValuePairMutable<bool, Func<string>>(true, PasswordValidator) },
                { "ViewIsValid", new KeyValuePairMutable<bool, Func<string>>(true, ViewValidator) }
            };
        }
    }
}
