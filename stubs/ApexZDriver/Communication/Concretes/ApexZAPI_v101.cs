// Stands in for the ApexZ driver library: the names of the instrument's JSON commands and events.
// Requests are {"id", "command", "args"}; replies {"id", "command", "success", "error", "data"};
// events {"event", "data"}.
namespace ApexZDriver.Communication.Concretes
{
    public static class ApexZAPI_v101
    {
        public const string CommandGetInfo = "getInfo";
        public const string CommandLogin = "login";
        public const string CommandLogout = "logout";
        public const string CommandGetCalibration = "getCalibration";
        public const string CommandGetStatus = "getStatus";
        public const string CommandGetCurrentSettings = "getCurrentSettings";
        public const string CommandUpdateCurrentSettings = "updateCurrentSettings";
        public const string CommandGetItem = "getItem";
        public const string CommandGetItems = "getItems";
        public const string CommandUpdateItem = "updateItem";
        public const string CommandRemoveItem = "removeItem";
        public const string CommandChangeCurrent = "changeCurrent";
        public const string CommandGetConfig = "getConfig";
        public const string CommandUpdateConfig = "updateConfig";
        public const string CommandGetSettings = "getSettings";
        public const string CommandUpdateSettings = "updateSettings";
        public const string CommandGetSamples = "getSamples";
        public const string CommandGetSampleCount = "getSampleCount";
        public const string CommandGetLocationStats = "getLocationStats";
        public const string CommandGetAuditTrail = "getAuditTrail";
        public const string CommandStart = "start";
        public const string CommandStop = "stop";
        public const string CommandSetClock = "setClock";
        public const string CommandSetRemoteControl = "setRemoteControl";

        public const string EventNewData = "newData";
        public const string EventNewStatus = "newStatus";

        /// <summary>
        /// The datagram an instrument answers with its discovery response.
        /// </summary>
        public const string DiscoveryRequest = "APEXZ_DISCOVER";

        /// <summary>
        /// Collections reached through the item commands.
        /// </summary>
        public const string ItemRecipe = "recipe";
        public const string ItemPreset = "preset";
        public const string ItemGroup = "group";
        public const string ItemRoom = "room";
        public const string ItemLocation = "location";
        public const string ItemUser = "user";
        public const string ItemBatch = "batch";
    }

    /// <summary>
    /// Thrown, when JSON exceptions are enabled, for a refused or unanswered request.
    /// </summary>
    public class ApexZJsonException : System.Exception
    {
        public ApexZJsonException(string message) : base(message)
        {
        }
    }

    /// <summary>
    /// The instrument's answer to an update: whether it took it, and what it now holds.
    /// </summary>
    public class UpdateResult<T>
    {
        public bool success { get; set; }
        public string message { get; set; }
        public T data { get; set; }
    }
}

namespace ApexZDriver.Communication.Concretes
{
    /// <summary>
    /// The instrument's answer to a login.
    /// </summary>
    public class LoginResult<TUser>
    {
        public bool success { get; set; }
        public string message { get; set; }
        public TUser user { get; set; }
    }
}
