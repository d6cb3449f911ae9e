/*
 * Declares a read-only user view for reports: identity, enabled flag, authority level and its
 * name, password settings, automatic-logout time, and new and modified flags.
 */
namespace DortaTra.Reports.Models
{
    public interface ILorledorUser
    {
        int Id { get; }
        bool Enabled { get; }
        string Username { get; }
        string Name { get; }
        string Description { get; }
        bool IsNew { get; }
        Security.UserAuthorityID Level { get; }
        string LevelName { get; }
        bool PasswordEnabled { get; }
        bool PasswordChangeRequired { get; }
        string Password { get; }
        int PasswordExpires { get; }
        System.DateTime PasswordModifedOn { get; }
        int AutoLogoutTime { get; }
        bool WasModified { get; }
    }
}
