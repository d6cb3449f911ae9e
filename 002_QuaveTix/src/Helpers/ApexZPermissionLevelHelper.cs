/*
 * Logs a user in to an ApexZ instrument and turns the account into a UserGroup permission level.
 * The switch picks a branch by the instrument's runtime driver type, and the first matching case
 * handles it. The v210 to v240 branches log in, read the instrument config and map the user's
 * first group number to a group. The v200 and v101 branches map the user's level onto the fixed
 * administrator, power user and operator levels. Failed logins return null, and instrument types
 * that no case handles throw NotSupportedException.
 */
using ApexZDriver.Communication;
using ApexZDriver.Instrument;
using ApexZDriver.v101;
using ApexZDriver.v200;
using ApexZDriver.v210;
using ApexZDriver.v220;
using ApexZDriver.v230;
using ApexZDriver.v240;
using QuaveTix.ViewModels.Users;
using System;
using System.Linq;
using System.Threading.Tasks;
using Telerik.Windows.Controls;
using User = ApexZDriver.v101.Concretes.User;
using UserGroup = ApexZDriver.v210.Concretes.UserGroup;

namespace QuaveTix.Helpers
{
    public static class ApexZPermissionLevelHelper
    {
        public static async Task<UserGroup> GetPermissionLevel(IApexZInstrumentBase instrument, string username,
            string clearTextPassword, RadWindow window = null)
        {
            switch (instrument)
            {
                // Same flow as the v230 branch, but the result is cast to the v240 configuration
                // type.
                case ApexZDriver.v240.ApexZInstrument v240Instrument:
                {
                    ApexZDriver.v210.Concretes.User user4;
                    try
                    {
                        // ConfigureAwait(true) makes the rest of the method continue on the
                        // caller's synchronization context, such as the UI thread.
                        var loginStatus = await v240Instrument.Login(username, clearTextPassword).ConfigureAwait(true);
                        // Null results when login fails, the user is missing, or the group list or
                        // its first entry is null; an empty group list throws on [0] inside the
                        // try and so also yields null.
                        if (loginStatus?.success != true || loginStatus.user?.userGroup?[0] == null)
                            return null;
                        user4 = loginStatus.user;
                    }
                    catch
                    {
                        return null;
                    }
                    // GetConfig sits outside the try, so its exceptions reach the caller; the as
                    // cast yields null when the config is not the v240 type, and that also ends in
                    // null.
                    var instrumentConfig = await v240Instrument.GetConfig() as
                        ApexZDriver.v240.Concretes.InstrumentConfig;
                    if (instrumentConfig == null) return null;
                    // Only the first group number counts: 0 maps to the administrator level, 1 to
                    // a built-in default group with -1 numbers, and any other number is looked up
                    // in the config.
                    switch (user4.userGroup[0])
                    {
                        case 0:
                            return ConfigurationHelper.GetAdministratorPermissionLevel(true);
                        case 1:
                            return UserGroup.CreateDefault("Default", -1, -1, true);
                        default:
                            // For example, group number 5 returns the configured group whose
                            // userGroupNumber is 5; null if no group matches or the config has no
                            // UserGroups.
                            return instrumentConfig.UserGroups?.FirstOrDefault(ug => ug.userGroupNumber == user4.userGroup[0]);
                    }
                }

                // Same flow with the v230 config type; login and group checks match the v240
                // branch.
                case ApexZDriver.v230.ApexZInstrument v230Instrument:
                {
                    ApexZDriver.v210.Concretes.User user1;
                    try
                    {
                        var loginStatus = await v230Instrument.Login(username, clearTextPassword).ConfigureAwait(true);
                        if (loginStatus?.success != true || loginStatus.user?.userGroup?[0] == null)
                            return null;
                        user1 = loginStatus.user;
                    }
                    catch
                    {
                        return null;
                    }
                    var instrumentConfig = await v230Instrument.GetConfig() as
                        ApexZDriver.v230.Concretes.InstrumentConfig;
                    if (instrumentConfig == null) return null;
                    switch (user1.userGroup[0])
                    {
                        case 0:
                            return ConfigurationHelper.GetAdministratorPermissionLevel(true);
                        case 1:
                            return UserGroup.CreateDefault("Default", -1, -1, true);
                        default:
                            return instrumentConfig.UserGroups?.FirstOrDefault(ug => ug.userGroupNumber == user1.userGroup[0]);
                    }
                }

                // Same flow with the v220 config type, still reading a v210 User from the login
                // result.
                case ApexZDriver.v220.ApexZInstrument v220Instrument:
                {
                    ApexZDriver.v210.Concretes.User user;
                    try
                    {
                        var loginStatus = await v220Instrument.Login(username, clearTextPassword).ConfigureAwait(true);
                        if (loginStatus?.success != true || loginStatus.user?.userGroup?[0] == null)
                            return null;
                        user = loginStatus.user;
                    }
                    catch
                    {
                        return null;
                    }
                    var instrumentConfig = await v220Instrument.GetConfig() as
                        ApexZDriver.v220.Concretes.InstrumentConfig;
                    if (instrumentConfig == null) return null;
                    switch (user.userGroup[0])
                    {
                        case 0:
                            return ConfigurationHelper.GetAdministratorPermissionLevel(true);
                        case 1:
                            return UserGroup.CreateDefault("Default", -1, -1, true);
                        default:
                            return instrumentConfig.UserGroups?.FirstOrDefault(ug => ug.userGroupNumber == user.userGroup[0]);
                    }
                }

                // Same flow with the v210 config type.
                case ApexZDriver.v210.ApexZInstrument v210Instrument:
                {
                    ApexZDriver.v210.Concretes.User user3;
                    try
                    {
                        var loginStatus = await v210Instrument.Login(username, clearTextPassword).ConfigureAwait(true);
                        if (loginStatus?.success != true || loginStatus.user?.userGroup?[0] == null)
                            return null;
                        user3 = loginStatus.user;
                    }
                    catch
                    {
                        return null;
                    }
                    var instrumentConfig = await v210Instrument.GetConfig() as
                        ApexZDriver.v210.Concretes.InstrumentConfig;
                    if (instrumentConfig == null) return null;
                    switch (user3.userGroup[0])
                    {
                        case 0:
                            return ConfigurationHelper.GetAdministratorPermissionLevel(true);
                        case 1:
                            return UserGroup.CreateDefault("Default", -1, -1, true);
                        default:
                            return instrumentConfig.UserGroups?.FirstOrDefault(ug => ug.userGroupNumber == user3.userGroup[0]);
                    }
                }

                // v200 logins return a user with a level instead of a group list, so only a null
                // user is rejected here.
                case ApexZDriver.v200.ApexZInstrument v200Instrument:
                {
                    ApexZDriver.v200.Concretes.User user;
                    try
                    {
                        var loginStatus = await v200Instrument.Login(username, clearTextPassword).ConfigureAwait(true);
                        if (loginStatus?.success != true || loginStatus.user == null)
                            return null;
                        user = loginStatus.user;
                    }
                    catch
                    {
                        return null;
                    }
                    // Levels are compared with the UserLevel constants, and these older versions
                    // pass false to the ConfigurationHelper calls; a level matching none of them
                    // gets the default group.
                    switch (user.level)
                    {
                        case var level when level == UserLevel.UserLevelAdministrator.Level:
                            return ConfigurationHelper.GetAdministratorPermissionLevel(false);
                        case var level when level == UserLevel.UserLevelPowerUser.Level:
                            return ConfigurationHelper.GetPowerUserPermissionLevel(false);
                        case var level when level == UserLevel.UserLevelOperator.Level:
                            return ConfigurationHelper.GetOperatorPermissionLevel(false);
                    }
                    return UserGroup.CreateDefault("Default", -1, -1, false);
                }

                // v101 has no login status; CheckUser returns the user directly, and null means
                // the credentials were rejected.
                case ApexZDriver.v101.ApexZInstrument v101Instrument:
                {
                    User userZ;
                    try
                    {
                        userZ = await v101Instrument.CheckUser(username, clearTextPassword).ConfigureAwait(true);
                        // The exception is caught by the catch just below, so a rejected user also
                        // makes the method return null.
                        if (userZ == null)
                            throw new Exception(window == null ? "Could not login." : window.TryFindResource("ApexPasswordInvalid") as string);
                    }
                    catch
                    {
                        return null;
                    }
                    // If level is not an int, the as cast gives null, the { } patterns do not
                    // match, and the default group is returned.
                    switch (userZ.level as int?)
                    {
                        case { } level when level == UserLevel.UserLevelAdministrator.Level:
                            return ConfigurationHelper.GetAdministratorPermissionLevel(false);
                        case { } level when level == UserLevel.UserLevelPowerUser.Level:
                            return ConfigurationHelper.GetPowerUserPermissionLevel(false);
                        case { } level when level == UserLevel.UserLevelOperator.Level:
                            return ConfigurationHelper.GetOperatorPermissionLevel(false);
                    }
                    return UserGroup.CreateDefault("Default", -1, -1, false);
                }

                // A null instrument also lands here, because type patterns never match null.
                default:
                    throw new NotSupportedException(
                        $"XChange doesn't support logging in to ApexZ Instrument {instrument}");
            }
        }
    }
}
