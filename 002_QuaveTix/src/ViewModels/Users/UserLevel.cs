/*
 * Defines the three fixed user levels, Operator through Administrator ranked 1 to 3, and resolves
 * each one's localized label from application resources.
 */
using System.Collections.Generic;
using System.Windows;

namespace QuaveTix.ViewModels.Users
{
    public class UserLevel
    {
        public static readonly UserLevel UserLevelOperator = new UserLevel { SystemName = "Operator", Level = 1 };
        public static readonly UserLevel UserLevelPowerUser = new UserLevel { SystemName = "Power User", Level = 2 };
        public static readonly UserLevel UserLevelAdministrator = new UserLevel { SystemName = "Administrator", Level = 3 };

        public static IEnumerable<UserLevel> UserLevels
        {
            get
            {
                // A new array on each call, ordered by ascending Level.
                return new[]
                {
                    UserLevelOperator,
                    UserLevelPowerUser,
                    UserLevelAdministrator
                };
            }
        }

        public string DisplayName
        {
            get
            {
                // Spaces become underscores, so 'Power User' looks up
                // 'Label_User_Level_Power_User'; TryFindResource gives null for a missing key, and
                // so does this property.
                return (string)Application.Current.TryFindResource("Label_User_Level_" + this.SystemName.Replace(' ', '_'));
            }
        }

        public string SystemName { get; private set; }
        public int Level { get; private set; }
    }
}
