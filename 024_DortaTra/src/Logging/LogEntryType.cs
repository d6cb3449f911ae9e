/*
 * Kinds of logged events, numbered explicitly from 1, so no member has the default value 0 and
 * each number stays fixed if members are reordered.
 */
namespace Logging
{
    public enum LogEntryType
    {
        Login = 1,
        Logout = 2,
        InstrumentDownload = 3,
        InstrumentUpload = 4,
        Display = 5,
        Print = 6,
        Export = 7,
        Post = 8,
        Add = 9,
        Modify = 10,
        Delete = 11,
        Archive = 12,
        Alert = 13,
        Error = 14,
        Startup = 15,
        Shutdown = 16,
        Driver = 17,
        Import = 18
    }
}
