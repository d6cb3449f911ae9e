using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using ApexZDriver.v210.Concretes;
using QuaveTix.Helpers;

namespace QuaveTix.ViewModels.Users
{
    /// <summary>
    /// Read-only view of a UserGroup; Name follows the group's name and is null when the group is
    /// null.
    /// </summary>
    public class PermissionLevelViewModel : ValidationViewModel
    {
        public string Name { get { return this.UserGroup?.name; } }
        private UserGroup userGroup;
        public UserGroup UserGroup
        {
            get { return userGroup; }
            protected set
            {
                if (Equals(userGroup, value))
                {
                    return;
                }

                userGroup = value;

                // Name is derived from UserGroup, so both notifications are raised together.
                OnPropertyChanged("Name");
                OnPropertyChanged("UserGroup");
            }
        }
        public PermissionLevelViewModel(UserGroup userGroup)
        {
            this.UserGroup = userGroup;
        }

        /// <summary>
        /// Implemented in derived classes.  This is how you setup the validation for the view.
        /// </summary>
        /// <returns>Dictionary of additional validators to run and their state - default false.</returns>
        protected override Dictionary<string, KeyValuePairMutable<bool, Func<string>>> GetValidators()
        {
            // Only the view-level validator is registered here, so the view counts as valid unless
            // more validators are added.
            var validators = new Dictionary<string, KeyValuePairMutable<bool, Func<string>>>()
            {
                { "ViewIsValid", new KeyValuePairMutable<bool, Func<string>>(true, ViewValidator) }
            };

            return validators;
        }

        /// <summary>
        /// The derived classes need to implement their own validation.  This provides the overall view validation
        /// that indiciates whether the view as a whole is valid or not.
        /// </summary>
        protected override string ViewValidator()
        {
            var result = true;

            // ANDs the state of every other validator; for example, states true, false, true give
            // false. With none, the result is true and the message is empty.
            foreach (var validator in this.Validators.Where(v => v.Key != "ViewIsValid"))
            {
                result &= validator.Value.Key;
            }

            ViewIsValid = result;

            // FindResource throws if the resource key is missing.
            return (!result) ?
                (string)Application.Current.FindResource("Validation_Check_All") : string.Empty;
        }

    }
}
