/*
 * Holds one ready-made PropertyChangedEventArgs per property name, so a view model can raise
 * PropertyChanged by passing a shared static field instead of building a new argument object on
 * every change. Each string is spelled exactly as its field is named, and that string is what a
 * binding compares with its property path, so an entry must follow any rename of the property it
 * stands for. PropertyChangedEventArgs exposes its name read-only, which lets one instance be
 * raised by any number of objects.
 */
using System.ComponentModel;

namespace QuaveTix.Helpers
{
// A file that contains PropertyChangedEventArgs for string literals in the UI Controls.
internal static class EventArgsCache
{
    internal static readonly PropertyChangedEventArgs Apex = new PropertyChangedEventArgs("Apex");
    /// <summary>
    /// Raised when ApexAuditTrailDataViewModel replaces its whole log collection after loading the
    /// trail.
    /// </summary>
    internal static readonly PropertyChangedEventArgs AuditLogs = new PropertyChangedEventArgs("AuditLogs");
    internal static readonly PropertyChangedEventArgs AvailableLocations = new PropertyChangedEventArgs("AvailableLocations");
    internal static readonly PropertyChangedEventArgs BadRecords = new PropertyChangedEventArgs("BadRecords");
    internal static readonly PropertyChangedEventArgs CanConfigure = new PropertyChangedEventArgs("CanConfigure");
    internal static readonly PropertyChangedEventArgs Count = new PropertyChangedEventArgs("Count");
    /// <summary>
    /// Passed by ApexBufferedDataViewModel's progress setter, which raises it only when the percent
    /// actually changes.
    /// </summary>
    internal static readonly PropertyChangedEventArgs DataDownloadProgress = new PropertyChangedEventArgs("DataDownloadProgress");
    internal static readonly PropertyChangedEventArgs DialogResult = new PropertyChangedEventArgs("DialogResult");
    internal static readonly PropertyChangedEventArgs DisableUserEnabledInstruments = new PropertyChangedEventArgs("DisableUserEnabledInstruments");
    internal static readonly PropertyChangedEventArgs EnableConfigUpload = new PropertyChangedEventArgs("EnableConfigUpload");
    internal static readonly PropertyChangedEventArgs ErrorMessage = new PropertyChangedEventArgs("ErrorMessage");
    internal static readonly PropertyChangedEventArgs ExpectedRecords = new PropertyChangedEventArgs("ExpectedRecords");
    internal static readonly PropertyChangedEventArgs GoodRecords = new PropertyChangedEventArgs("GoodRecords");
    /// <summary>
    /// Spelled "Disable", as the ApexBufferedDataViewModel property it announces is; changing the
    /// spelling here alone would stop that binding from updating.
    /// </summary>
    internal static readonly PropertyChangedEventArgs IncludeDisableChannels = new PropertyChangedEventArgs("IncludeDisableChannels");
    internal static readonly PropertyChangedEventArgs Instrument = new PropertyChangedEventArgs("Instrument");
    internal static readonly PropertyChangedEventArgs IsAuthenticated = new PropertyChangedEventArgs("IsAuthenticated");
    /// <summary>
    /// IsDownloading and IsDownloadingLocations are raised separately, so a screen can show a
    /// sample download and a location-stats load as two busy states.
    /// </summary>
    internal static readonly PropertyChangedEventArgs IsDownloading = new PropertyChangedEventArgs("IsDownloading");
    internal static readonly PropertyChangedEventArgs IsDownloadingLocations = new PropertyChangedEventArgs("IsDownloadingLocations");
    internal static readonly PropertyChangedEventArgs IsError = new PropertyChangedEventArgs("IsError");
    internal static readonly PropertyChangedEventArgs Items = new PropertyChangedEventArgs("Items");
    internal static readonly PropertyChangedEventArgs Location = new PropertyChangedEventArgs("Location");
    /// <summary>
    /// Raised on every location-stats load, even when the instrument returns null or the same list.
    /// </summary>
    internal static readonly PropertyChangedEventArgs LocationDataStats = new PropertyChangedEventArgs("LocationDataStats");
    internal static readonly PropertyChangedEventArgs LoggedInUserPermissions = new PropertyChangedEventArgs("LoggedInUserPermissions");
    internal static readonly PropertyChangedEventArgs ModelName = new PropertyChangedEventArgs("ModelName");
    internal static readonly PropertyChangedEventArgs NoRoom = new PropertyChangedEventArgs("NoRoom");
    internal static readonly PropertyChangedEventArgs OnSaveData = new PropertyChangedEventArgs("OnSaveData");
    internal static readonly PropertyChangedEventArgs Password = new PropertyChangedEventArgs("Password");
    internal static readonly PropertyChangedEventArgs Selected = new PropertyChangedEventArgs("Selected");
    internal static readonly PropertyChangedEventArgs SelectedInstrument = new PropertyChangedEventArgs("SelectedInstrument");
    internal static readonly PropertyChangedEventArgs SelectedInstruments = new PropertyChangedEventArgs("SelectedInstruments");
    /// <summary>
    /// Raised whenever the selection is assigned; ApexBufferedDataViewModel reads the selection
    /// only when LoadData starts.
    /// </summary>
    internal static readonly PropertyChangedEventArgs SelectedLocationDataStats = new PropertyChangedEventArgs("SelectedLocationDataStats");
    internal static readonly PropertyChangedEventArgs SerialNumber = new PropertyChangedEventArgs("SerialNumber");
    internal static readonly PropertyChangedEventArgs TotalRecords = new PropertyChangedEventArgs("TotalRecords");
    internal static readonly PropertyChangedEventArgs User = new PropertyChangedEventArgs("User");
}
}
