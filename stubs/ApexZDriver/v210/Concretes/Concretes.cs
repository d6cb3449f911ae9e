// Stands in for the ApexZ driver library: records that changed with 2.1 firmware (users in
// permission groups).
using System.Collections.Generic;
using ApexZDriver.v200.Concretes;

namespace ApexZDriver.v210.Concretes
{
    /// <summary>
    /// From 2.1 on, the current settings also name the logged-in user's group.
    /// </summary>
    public class CurrentSettings : ApexZDriver.v200.Concretes.CurrentSettings
    {
        public int? CurrentUserGroup { get; set; }
    }

    public class User
    {
        public int userNumber { get; set; }
        public string userName { get; set; }
        public string password { get; set; }
        public int level { get; set; }
        public string firstName { get; set; }
        public string lastName { get; set; }
        public bool enabled { get; set; } = true;
        /// <summary>
        /// The user's permission groups; the first decides (0 administrator, 1 default).
        /// </summary>
        public IList<int> userGroup { get; set; }
    }

    public class ScreenPermission
    {
        public bool? view { get; set; }
        public bool? edit { get; set; }
    }

    public class MainScreenPermissions
    {
        public ScreenPermission dataRecordScreen { get; set; }
        public ScreenPermission recipeScreen { get; set; }
        public ScreenPermission settingsScreen { get; set; }
        public ScreenPermission userScreen { get; set; }
    }

    public class ExecutePermission
    {
        public bool? execute { get; set; }
    }

    public class PermissionEntry
    {
        public ExecutePermission permission { get; set; }
    }

    public class DataReportScreenPermissions
    {
        public PermissionEntry exportDataReports { get; set; }
        public PermissionEntry printDataReports { get; set; }
    }

    /// <summary>
    /// A named permission group.
    /// </summary>
    public class UserGroup
    {
        public int userGroupNumber { get; set; }
        public string name { get; set; }
        public int level { get; set; }
        /// <summary>
        /// True for groups kept by the instrument (2.1 and later), false for groups made up from a
        /// first-generation user level.
        /// </summary>
        public bool groupBased { get; set; }
        public MainScreenPermissions mainScreenPermissions { get; set; }
        public DataReportScreenPermissions dataReportScreenPermissions { get; set; }

        /// <summary>
        /// A group that may view data but change and export nothing.
        /// </summary>
        public static UserGroup CreateDefault(string name, int userGroupNumber, int level, bool groupBased)
        {
            return Create(name, userGroupNumber, level, groupBased, false, false);
        }

        internal static UserGroup Create(string name, int userGroupNumber, int level, bool groupBased, bool edit, bool admin)
        {
            ScreenPermission Screen(bool canEdit) => new ScreenPermission { view = true, edit = canEdit };
            PermissionEntry Execute(bool can) => new PermissionEntry { permission = new ExecutePermission { execute = can } };
            return new UserGroup
            {
                name = name, userGroupNumber = userGroupNumber, level = level, groupBased = groupBased,
                mainScreenPermissions = new MainScreenPermissions
                {
                    dataRecordScreen = Screen(edit), recipeScreen = Screen(edit), settingsScreen = Screen(admin), userScreen = Screen(admin),
                },
                dataReportScreenPermissions = new DataReportScreenPermissions { exportDataReports = Execute(edit), printDataReports = Execute(true) },
            };
        }
    }

    public class InstrumentConfig
    {
        public IList<Location> Locations { get; set; }
        public IList<Preset> Presets { get; set; }
        public IList<Group> Groups { get; set; }
        public IList<Recipe> Recipes { get; set; }
        public IList<User> Users { get; set; }
        public IList<UserGroup> UserGroups { get; set; }
        public ApexZDriver.v101.Concretes.InstrumentSettings Settings { get; set; }
    }
}
