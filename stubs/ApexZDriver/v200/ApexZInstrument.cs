// Stands in for the ApexZ driver library: the instrument class for 2.0 firmware.
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using ApexZDriver.Communication.Concretes;
using ApexZDriver.Instrument;
using ApexZDriver.v200.Concretes;
using static ApexZDriver.Communication.Concretes.ApexZAPI_v101;

namespace ApexZDriver.v200
{
    public class ApexZInstrument : ApexZInstrumentBase<SimplifiedSample, Status>
    {
        public Task<Calibration> GetCalibration(bool enableJsonExceptions = false) =>
            Call<Calibration>(CommandGetCalibration, null, null, enableJsonExceptions);

        public Task<Status> GetStatus(int timeout = 0, bool enableJsonExceptions = false) =>
            Call<Status>(CommandGetStatus, null, timeout, enableJsonExceptions);

        public Task<CurrentSettings> GetCurrentSettings(bool enableJsonExceptions = false) =>
            Call<CurrentSettings>(CommandGetCurrentSettings, null, null, enableJsonExceptions);

        public Task<UpdateResult<CurrentSettings>> UpdateCurrentSettings(CurrentSettings settings, bool enableJsonExceptions = false) =>
            Call<UpdateResult<CurrentSettings>>(CommandUpdateCurrentSettings, new { settings }, null, enableJsonExceptions);

        public Task<IList<SimplifiedSample>> GetHistoricSamples(int page, int pageSize, DateTime? startDateTime, DateTime? endDateTime, List<int> locations, int timeout = 0, bool enableJsonExceptions = false) =>
            GetSamples<SimplifiedSample>(page, pageSize, startDateTime, endDateTime, locations, timeout, enableJsonExceptions);

        public Task<int?> GetHistoricSamplesCount(DateTime? startDateTime, DateTime? endDateTime, List<int> locations, int timeout = 0, bool enableJsonExceptions = false) =>
            GetSampleCount(startDateTime, endDateTime, locations, timeout, enableJsonExceptions);

        public Task<int> GetDataRecordsCount(bool enableJsonExceptions = false) =>
            GetRecordCount(null, enableJsonExceptions);

        public Task<DateTime?> GetLastDataRecordTimestamp(bool enableJsonExceptions = false) =>
            GetLastRecordTime(null, enableJsonExceptions);

        public Task<Preset> GetPreset(int presetNum, bool includeDefault, bool defaultPreset, int timeout = 0, bool enableJsonExceptions = false) =>
            GetItem<Preset>(ItemPreset, presetNum, includeDefault, defaultPreset, timeout, enableJsonExceptions);

        public Task<Recipe> GetRecipe(int recNum, bool includeDefault, bool defaultRecipe, int timeout = 0, bool enableJsonExceptions = false) =>
            GetItem<Recipe>(ItemRecipe, recNum, includeDefault, defaultRecipe, timeout, enableJsonExceptions);

        public Task<Group> GetGroup(int groupNum, bool includeDefault, bool includeTemplate, int timeout = 0, bool enableJsonExceptions = false) =>
            GetItem<Group>(ItemGroup, groupNum, includeDefault, includeTemplate, timeout, enableJsonExceptions);

        public Task<Location> GetLocation(int locNumber, bool enableJsonExceptions = false) =>
            GetItem<Location>(ItemLocation, locNumber, false, false, null, enableJsonExceptions);

        public Task<IList<Location>> GetLocations(bool enableJsonExceptions = false) =>
            GetItems<Location>(ItemLocation, null, enableJsonExceptions);

        public Task<Recipe> ChangeCurrentRecipe(int recNum, bool enableJsonExceptions = false) =>
            ChangeCurrent<Recipe>(ItemRecipe, recNum, null, enableJsonExceptions);

        public Task<Location> ChangeCurrentLocation(int locNum, bool enableJsonExceptions = false) =>
            ChangeCurrent<Location>(ItemLocation, locNum, null, enableJsonExceptions);

        public Task<string> ChangeCurrentBatch(string batch, bool enableJsonExceptions = false) =>
            ChangeCurrent<string>(ItemBatch, batch ?? string.Empty, null, enableJsonExceptions);

        public Task<Group> ChangeCurrentGroup(int groupNum, bool enableJsonExceptions = false) =>
            ChangeCurrent<Group>(ItemGroup, groupNum, null, enableJsonExceptions);

        public Task<Preset> ChangeCurrentPreset(int presetNum, bool enableJsonExceptions = false) =>
            ChangeCurrent<Preset>(ItemPreset, presetNum, null, enableJsonExceptions);

        public Task<Recipe> UpdateRecipe(Recipe recipe, bool enableJsonExceptions = false) =>
            UpdateItem(ItemRecipe, recipe, null, enableJsonExceptions);

        public Task<Preset> UpdatePreset(Preset preset, bool enableJsonExceptions = false) =>
            UpdateItem(ItemPreset, preset, null, enableJsonExceptions);

        public Task<bool?> Start(int? timeout = null, bool enableJsonExceptions = false) =>
            Call<bool?>(CommandStart, null, timeout, enableJsonExceptions);

        public Task<bool?> Stop(int? timeout = null, bool enableJsonExceptions = false) =>
            Call<bool?>(CommandStop, null, timeout, enableJsonExceptions);

        public Task<LoginResult<User>> Login(string userName, string password, int timeout = 0, bool enableJsonExceptions = false) =>
            Call<LoginResult<User>>(CommandLogin, new { user = userName, password }, timeout, enableJsonExceptions);

        public Task<IList<AuditTrail>> GetAuditTrail(DateTime? startDateTime = null, DateTime? endDateTime = null, int timeout = 0, bool enableJsonExceptions = false) =>
            GetAuditEntries<AuditTrail>(startDateTime, endDateTime, timeout, enableJsonExceptions);

        public Task<bool?> UpdateClock(DateTime dateTime, int timeout = 0, bool enableJsonExceptions = false) =>
            SetClock(dateTime, timeout, enableJsonExceptions);

        public Task<bool?> SetRemoteControl(bool remote, int timeout = 0, bool enableJsonExceptions = false) =>
            Call<bool?>(CommandSetRemoteControl, new { remote }, timeout, enableJsonExceptions);
    }
}
