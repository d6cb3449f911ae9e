// Stands in for the ApexZ driver library: what the 2.1 to 2.4 firmware instrument classes share;
// every call takes a timeout (0 = the connection's default).
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using ApexZDriver.Communication.Concretes;
using ApexZDriver.v200.Concretes;
using static ApexZDriver.Communication.Concretes.ApexZAPI_v101;

namespace ApexZDriver.Instrument
{
    public abstract class Generation2Instrument<TCurrentSettings, TRecipe, TConfig> : ApexZInstrumentBase<SimplifiedSample, Status>
        where TCurrentSettings : v200.Concretes.CurrentSettings
        where TRecipe : v200.Concretes.Recipe
        where TConfig : v210.Concretes.InstrumentConfig
    {
        public Task<Calibration> GetCalibration(int timeout = 0, bool enableJsonExceptions = false) =>
            Call<Calibration>(CommandGetCalibration, null, timeout, enableJsonExceptions);

        public Task<Status> GetStatus(int timeout = 0, bool enableJsonExceptions = false) =>
            Call<Status>(CommandGetStatus, null, timeout, enableJsonExceptions);

        public Task<TCurrentSettings> GetCurrentSettings(int timeout = 0, bool enableJsonExceptions = false) =>
            Call<TCurrentSettings>(CommandGetCurrentSettings, null, timeout, enableJsonExceptions);

        public Task<UpdateResult<TCurrentSettings>> UpdateCurrentSettings(TCurrentSettings settings, int timeout = 0, bool enableJsonExceptions = false) =>
            Call<UpdateResult<TCurrentSettings>>(CommandUpdateCurrentSettings, new { settings }, timeout, enableJsonExceptions);

        public Task<IList<SimplifiedSample>> GetHistoricSamples(int page, int pageSize, DateTime? startDateTime, DateTime? endDateTime, List<int> locations, int timeout = 0, bool enableJsonExceptions = false) =>
            GetSamples<SimplifiedSample>(page, pageSize, startDateTime, endDateTime, locations, timeout, enableJsonExceptions);

        public Task<int?> GetHistoricSamplesCount(DateTime? startDateTime, DateTime? endDateTime, List<int> locations, int timeout = 0, bool enableJsonExceptions = false) =>
            GetSampleCount(startDateTime, endDateTime, locations, timeout, enableJsonExceptions);

        public Task<int> GetDataRecordsCount(int timeout = 0, bool enableJsonExceptions = false) =>
            GetRecordCount(timeout, enableJsonExceptions);

        public Task<DateTime?> GetLastDataRecordTimestamp(int timeout = 0, bool enableJsonExceptions = false) =>
            GetLastRecordTime(timeout, enableJsonExceptions);

        public Task<Preset> GetPreset(int presetNum, bool includeDefault, bool defaultPreset, int timeout = 0, bool enableJsonExceptions = false) =>
            GetItem<Preset>(ItemPreset, presetNum, includeDefault, defaultPreset, timeout, enableJsonExceptions);

        public Task<TRecipe> GetRecipe(int recNum, bool includeDefault, bool defaultRecipe, int timeout = 0, bool enableJsonExceptions = false) =>
            GetItem<TRecipe>(ItemRecipe, recNum, includeDefault, defaultRecipe, timeout, enableJsonExceptions);

        public Task<Group> GetGroup(int groupNum, bool includeDefault, bool includeTemplate, int timeout = 0, bool enableJsonExceptions = false) =>
            GetItem<Group>(ItemGroup, groupNum, includeDefault, includeTemplate, timeout, enableJsonExceptions);

        public Task<Location> GetLocation(int locNumber, int timeout = 0, bool enableJsonExceptions = false) =>
            GetItem<Location>(ItemLocation, locNumber, false, false, timeout, enableJsonExceptions);

        public Task<IList<Location>> GetLocations(int timeout = 0, bool enableJsonExceptions = false) =>
            GetItems<Location>(ItemLocation, timeout, enableJsonExceptions);

        public Task<TRecipe> ChangeCurrentRecipe(int recNum, int timeout = 0, bool enableJsonExceptions = false) =>
            ChangeCurrent<TRecipe>(ItemRecipe, recNum, timeout, enableJsonExceptions);

        public Task<Location> ChangeCurrentLocation(int locNum, int timeout = 0, bool enableJsonExceptions = false) =>
            ChangeCurrent<Location>(ItemLocation, locNum, timeout, enableJsonExceptions);

        public Task<string> ChangeCurrentBatch(string batch, int timeout = 0, bool enableJsonExceptions = false) =>
            ChangeCurrent<string>(ItemBatch, batch ?? string.Empty, timeout, enableJsonExceptions);

        public Task<Group> ChangeCurrentGroup(int groupNum, int timeout = 0, bool enableJsonExceptions = false) =>
            ChangeCurrent<Group>(ItemGroup, groupNum, timeout, enableJsonExceptions);

        public Task<Preset> ChangeCurrentPreset(int presetNum, int timeout = 0, bool enableJsonExceptions = false) =>
            ChangeCurrent<Preset>(ItemPreset, presetNum, timeout, enableJsonExceptions);

        public Task<TRecipe> UpdateRecipe(TRecipe recipe, int timeout = 0, bool enableJsonExceptions = false) =>
            UpdateItem(ItemRecipe, recipe, timeout, enableJsonExceptions);

        public Task<Preset> UpdatePreset(Preset preset, int timeout = 0, bool enableJsonExceptions = false) =>
            UpdateItem(ItemPreset, preset, timeout, enableJsonExceptions);

        public Task<bool?> Start(int? timeout = null, bool enableJsonExceptions = false) =>
            Call<bool?>(CommandStart, null, timeout, enableJsonExceptions);

        public Task<bool?> Stop(int? timeout = null, bool enableJsonExceptions = false) =>
            Call<bool?>(CommandStop, null, timeout, enableJsonExceptions);

        public Task<LoginResult<v210.Concretes.User>> Login(string userName, string password, int timeout = 0, bool enableJsonExceptions = false) =>
            Call<LoginResult<v210.Concretes.User>>(CommandLogin, new { user = userName, password }, timeout, enableJsonExceptions);

        /// <summary>
        /// exclusive reserves the configuration: until this connection closes the instrument takes
        /// configuration updates from it only.
        /// </summary>
        public Task<TConfig> GetConfig(bool exclusive = false, int timeout = 0, bool enableJsonExceptions = false) =>
            Call<TConfig>(CommandGetConfig, new { exclusive }, timeout, enableJsonExceptions);

        public Task<IList<AuditTrail>> GetAuditTrail(DateTime? startDateTime = null, DateTime? endDateTime = null, int timeout = 0, bool enableJsonExceptions = false) =>
            GetAuditEntries<AuditTrail>(startDateTime, endDateTime, timeout, enableJsonExceptions);

        public Task<bool?> UpdateClock(DateTime dateTime, int timeout = 0, bool enableJsonExceptions = false) =>
            SetClock(dateTime, timeout, enableJsonExceptions);

        public Task<bool?> SetRemoteControl(bool remote, int timeout = 0, bool enableJsonExceptions = false) =>
            Call<bool?>(CommandSetRemoteControl, new { remote }, timeout, enableJsonExceptions);
    }
}
