/*
 * User authority levels with implicit values from 0 for User to 3 for PowerUser.
 */
namespace Security
{
    public enum UserAuthorityID
    {
        User,
        Admin,
        God,
        PowerUser
    }
}
