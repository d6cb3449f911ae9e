// Stands in for the ApexZ driver library: the permission groups that go with the fixed user levels.
using ApexZDriver.v210.Concretes;

namespace ApexZDriver.Communication
{
    public static class ConfigurationHelper
    {
        public static UserGroup GetAdministratorPermissionLevel(bool groupBased) =>
            UserGroup.Create("Administrator", 0, 3, groupBased, true, true);

        public static UserGroup GetPowerUserPermissionLevel(bool groupBased) =>
            UserGroup.Create("Power User", -1, 2, groupBased, true, false);

        public static UserGroup GetOperatorPermissionLevel(bool groupBased) =>
            UserGroup.Create("Operator", -1, 1, groupBased, false, false);
    }
}
