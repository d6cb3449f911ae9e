/*
 * Historic samples are read from the ApexZDriver in pages and converted into device records, and
 * their count is read with the same filters. The buffer's record count and last timestamp are
 * gathered into a keyed stats dictionary. The device is also reset to room 0, recipe 0, the given
 * location and an empty batch, and the read-back settings are compared to confirm the change.
 */
using ApexZDriver.Instrument;
using ApexZDriver.v101.Concretes;
using ApexZDriver.v200.Concretes;
using ApexZDriver.v210.Concretes;
using ApexZDriver.v220.Concretes;
using ApexZDriver.v230.Concretes;
using ApexZDriver.v240.Concretes;
using LORLEDOR.Communication.Socket.Interfaces;
using LORLEDOR.DataStructures;
using System;
using System.Collections.Generic;
using System.Linq;
using SimplifiedSample = ApexZDriver.v101.Concretes.SimplifiedSample;

namespace LORLEDOR.Communication.Socket.Concretes
{
    public partial class ApexZDriverTranslator_v101 : IApexZDriverTranslator, IDisposable
    {
        public virtual List<IDeviceRecord> GetHistoricRecords(
            int page = 1,
            int pageSize = 1000,
            DateTime? startDateTime = null,
            DateTime? endDateTime = null,
            List<int> locations = null,
            bool enableJsonExceptions = false
        )
        {
            // Cast throws if any returned sample is not the v101 SimplifiedSample, and each sample
            // becomes one record, so the result keeps the page's order and size.
            return
                (
                    from sample
                    in ApexZDriver.GetHistoricSamples(
                        page,
                        pageSize,
                        startDateTime,
                        endDateTime,
                        locations,
                        enableJsonExceptions
                    ).Cast<SimplifiedSample>().ToList()
                    select utility.GetDeviceRecordFromRaw(sample)
                ).ToList();
        }

        public virtual int GetHistoricRecordCount(
            DateTime? startDateTime = null,
            DateTime? endDateTime = null,
            List<int> locations = null,
            bool enableJsonExceptions = false
        )
        {
            // Takes the same date and location filters as GetHistoricRecords but no paging, so it
            // counts across all pages.
            return ApexZDriver.GetHistoricSampleCount(
                startDateTime,
                endDateTime,
                locations,
                enableJsonExceptions
            );
        }

        public Dictionary<string, object> GetDataBufferStats(
            bool enableJsonExceptions = false
        )
        {
            // This MinValue stays in the result when the buffer is empty.
            DateTime? lastDateTime = new DateTime?(DateTime.MinValue);
            Dictionary<string, object> dbStats = new Dictionary<string, object>();
            int bufferCount = ApexZDriver.GetDataRecordsCount(enableJsonExceptions);

            // The timestamp is requested only when the buffer holds at least one record.
            if (bufferCount > 0)
            {
                lastDateTime = ApexZDriver.GetLastDataRecordTimestamp(enableJsonExceptions);
            }

            // Callers read these values by these exact key strings.
            dbStats.Add("Buffer Count", bufferCount);
            dbStats.Add("Last Recorded Sample", lastDateTime);

            return dbStats;
        }

        /// <summary>
        /// set DefaultSetting
        /// </summary>
        /// <param name="location">location to set as current</param>
        /// <returns>true/false based on success</returns>
        public virtual bool SetDefaultSetting(int location)
        {
            // The room and recipe returned here are kept and compared with the read-back settings
            // below.
            dynamic room = ApexZDriver.ChangeCurrentRoom(0, false);
            dynamic recipe = ApexZDriver.ChangeCurrentRecipe(0, false);
            ApexZDriver.ChangeCurrentLocation(location, false);
            string batch = ApexZDriver.ChangeCurrentBatch(string.Empty, false);
            dynamic currentSettings = ApexZDriver.GetCurrentSettings(false);
            dynamic recipeWasSamplingCycles = currentSettings.CurrentRecipe;
            dynamic roomWasSamplingCycles = currentSettings.CurrentRoom;
            dynamic currentBatch = currentSettings.CurrentBatch;
            dynamic default_recipe = ApexZDriver.GetRecipe(0, true, true, false);

            // Recipe 0's sample cycles are set to 0 and written back, then recipe 0 is selected
            // again after the update.
            default_recipe.sampleParam.sampleCycles = 0;
            ApexZDriver.UpdateRecipe(default_recipe);
            ApexZDriver.ChangeCurrentRecipe(0, false);

            // The location change is not part of this check.
            bool isDefaultSetting =
                default_recipe.id == recipe.id &&
                recipe.id == recipeWasSamplingCycles.id &&
                room.Id == roomWasSamplingCycles.Id &&
                batch == currentBatch;

            return isDefaultSetting;
        }
    }
}
