/*
 * Adapts an ApexZInstrument from the v240 driver library to the synchronous DriverApexZ interface,
 * so callers can query and change a connected instrument without awaiting. Most members hand an
 * instrument method to the inherited GetSafeAsyncResult helper, with either 0 or LowDelayTimeout
 * as the value after the request arguments. The others start the instrument call with Task.Run,
 * block with Wait, and turn a null result into a TimeoutException. Each member reaches the device
 * only through the one instrument held in the field.
 */
using ApexZDriver.v240;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace LORLEDOR.Communication.Socket
{
    /// <summary>
    /// Results are returned as dynamic or object, so callers get the versioned concrete types
    /// (v200, v210, v230) without the base class naming them.
    /// </summary>
    public class DriverApexZ_240 : DriverApexZ
    {
        /// <summary>
        /// Set once in the constructor; every member reads it, so all calls on this driver go to
        /// the same instrument.
        /// </summary>
        private readonly ApexZInstrument apexZInstrument;

        /// <param name="timeoutAdjustment">The amount of extra time in ms to wait before doing the process requested</param>
        public DriverApexZ_240(ApexZInstrument apexZInstrument, int timeoutAdjustment = 0) : base(timeoutAdjustment)
        {
            // The instrument is stored as given; nothing here checks it for null, so a null
            // instrument only fails when a member first uses it.
            this.apexZInstrument = apexZInstrument;
        }

        public override string ChangeCurrentBatch(string batch = "", bool enableJsonExceptions = false)
        {
            // The value after the batch is 0, as in the other read and change calls; only Start,
            // Stop, GetStatus, UpdateClock and SetRemoteControl pass LowDelayTimeout here.
            return GetSafeAsyncResult<string, string>(apexZInstrument.ChangeCurrentBatch, batch, 0, enableJsonExceptions);
        }

        public override dynamic ChangeCurrentGroup(int groupNum, bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<int, ApexZDriver.v200.Concretes.Group>(apexZInstrument.ChangeCurrentGroup, groupNum, 0, enableJsonExceptions);
        }

        public override dynamic ChangeCurrentLocation(int locNum = 0, bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<int, ApexZDriver.v200.Concretes.Location>(apexZInstrument.ChangeCurrentLocation, locNum, 0, enableJsonExceptions);
        }

        public override dynamic ChangeCurrentPreset(int presetNum, bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<int, ApexZDriver.v200.Concretes.Preset>(apexZInstrument.ChangeCurrentPreset, presetNum, 0, enableJsonExceptions);
        }

        public override dynamic ChangeCurrentRecipe(int recNum = 0, bool enableJsonExceptions = false)
        {
            return null;
        }

        public override dynamic ChangeCurrentRoom(int roomNum = 0, bool enableJsonExceptions = false)
        {
            return null;
        }

        public override dynamic GetCurrentSettings(bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<ApexZDriver.v210.Concretes.CurrentSettings>(apexZInstrument.GetCurrentSettings, 0, enableJsonExceptions);
        }

        public override int GetDataRecordsCount(bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult(apexZInstrument.GetDataRecordsCount, 0, enableJsonExceptions);
        }

        public override dynamic GetGroup(int groupNum, bool includeDefault, bool includeTemplate, bool enableJsonExceptions = false)
        {
            // Running the call through Task.Run before blocking keeps its continuations off the
            // caller's synchronization context, so Wait does not deadlock on a UI or
            // single-threaded context.
            Task<ApexZDriver.v200.Concretes.Group> task = Task.Run(async () =>
            {
                return await apexZInstrument.GetGroup(groupNum, includeDefault, includeTemplate, 0, enableJsonExceptions).ConfigureAwait(false);
            });
            // Wait blocks the calling thread until the instrument answers; a fault in the call
            // surfaces as an AggregateException here rather than as the TimeoutException below.
            task.Wait();

            // A null group is reported as a TimeoutException, so callers never receive null from
            // this method.
            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }

        public override int GetHistoricSampleCount(DateTime? startDateTime, DateTime? endDateTime, List<int> locations, bool enableJsonExceptions = false)
        {
            // The instrument returns int?, and the ?? below turns a missing count into an
            // exception instead of a default of 0.
            Task<int?> task = Task.Run(async () =>
            {
                return await apexZInstrument.GetHistoricSamplesCount(startDateTime, endDateTime, locations, 0, enableJsonExceptions).ConfigureAwait(false);
            });
            task.Wait();

            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }

        public override IList<dynamic> GetHistoricSamples(int page, int pageSize, DateTime? startDateTime, DateTime? endDateTime, List<int> locations, bool enableJsonExceptions = false)
        {
            Task<IList<ApexZDriver.v200.Concretes.SimplifiedSample>> task = Task.Run(async () =>
            {
                // This call passes a value scaled by page size, at least 2000, where other calls
                // pass 0: pageSize 50 gives Math.Max(1000, 2000) = 2000, and pageSize 200 gives
                // 4000.
                return await apexZInstrument.GetHistoricSamples(page, pageSize, startDateTime, endDateTime, locations, Math.Max(pageSize * 20, 2000), enableJsonExceptions).ConfigureAwait(false);
            });
            task.Wait();

            if (task.Result == null)
            {
                throw new TimeoutException("There was a problem talking to the instrument.");
            }

            // The samples are copied into a new list because an IList of SimplifiedSample cannot
            // be returned as IList<dynamic>; generic lists are invariant.
            List<dynamic> samples = new List<dynamic>();
            samples.AddRange(task.Result);
            return samples;
        }

        public override DateTime? GetLastDataRecordTimestamp(bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult(apexZInstrument.GetLastDataRecordTimestamp, 0, enableJsonExceptions);
        }

        public override dynamic GetLocation(int locNumber, bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<int, ApexZDriver.v200.Concretes.Location>(apexZInstrument.GetLocation, locNumber, 0, enableJsonExceptions);
        }

        public override dynamic GetLocations(bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult(apexZInstrument.GetLocations, 0, enableJsonExceptions);
        }

        public override dynamic GetPreset(int presetNum, bool template, bool defaultPreset, bool enableJsonExceptions = false)
        {
            Task<ApexZDriver.v200.Concretes.Preset> task = Task.Run(async () =>
            {
                return await apexZInstrument.GetPreset(presetNum, template, defaultPreset, 0, enableJsonExceptions).ConfigureAwait(false);
            });
            task.Wait();

            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }

        public override dynamic GetRecipe(int recNum, bool template, bool defaultRecipe, bool enableJsonExceptions = false)
        {
            Task<ApexZDriver.v230.Concretes.Recipe> task = Task.Run(async () =>
            {
                return await apexZInstrument.GetRecipe(recNum, template, defaultRecipe, 0, enableJsonExceptions).ConfigureAwait(false);
            });
            task.Wait();

            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }

        public override void Start(bool enableJsonExceptions = false)
        {
            // The bool? result is discarded, so the caller cannot tell from the return value
            // whether the instrument accepted the start.
            GetSafeAsyncResult<int?, bool?>(apexZInstrument.Start, LowDelayTimeout, enableJsonExceptions);
        }

        public override void Stop(bool enableJsonExceptions = false)
        {
            GetSafeAsyncResult<int?, bool?>(apexZInstrument.Stop, LowDelayTimeout, enableJsonExceptions);
        }

        public override ApexZDriver.Communication.Concretes.AutoDiscoverResponse GetAutoDiscoverResponse(bool enableJsonExceptions = false)
        {
            // Returns the instrument's InstrumentInfo property directly instead of going through
            // the async helpers, so enableJsonExceptions has no effect here.
            return apexZInstrument.InstrumentInfo;
        }

        public override object GetCalibration(bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<ApexZDriver.v200.Concretes.Calibration>(apexZInstrument.GetCalibration, 0, enableJsonExceptions);
        }

        public override object GetStatus(bool enableJsonExceptions = false)
        {
            // Status uses LowDelayTimeout, while calibration and the other reads pass 0.
            return GetSafeAsyncResult<ApexZDriver.v200.Concretes.Status>(apexZInstrument.GetStatus, LowDelayTimeout, enableJsonExceptions);
        }

        public override void UpdateClock(DateTime dateTime, bool enableJsonExceptions = false)
        {
            // The clock is set from the given DateTime as is; no time-zone conversion happens
            // here.
            GetSafeAsyncResult<DateTime, bool?>(apexZInstrument.UpdateClock, dateTime, LowDelayTimeout, enableJsonExceptions);
        }

        public override void SetRemoteControl(bool value, bool enableJsonExceptions = false)
        {
            GetSafeAsyncResult<bool, bool?>(apexZInstrument.SetRemoteControl, value, LowDelayTimeout, enableJsonExceptions);
        }

        public override dynamic UpdateCurrentSettings(dynamic settings, bool enableJsonExceptions = false)
        {
            // Because settings is dynamic, this call is bound at run time. The named argument
            // leaves the instrument method's remaining parameters at their defaults.
            Task<dynamic> task = Task.Run(async () => await apexZInstrument.UpdateCurrentSettings(settings, enableJsonExceptions: enableJsonExceptions).ConfigureAwait(false));
            task.Wait();

            // As with the reads, a null reply from the update is treated as a failed exchange and
            // raised as a TimeoutException.
            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }

        public override dynamic UpdatePreset(dynamic preset, bool enableJsonExceptions = false)
        {
            // The preset is passed through as a dynamic value with no checks. Whether its shape
            // matches what the instrument expects is only found at run time.
            Task<dynamic> task = Task.Run(async () => await apexZInstrument.UpdatePreset(preset, enableJsonExceptions: enableJsonExceptions).ConfigureAwait(false));
            task.Wait();

            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }

        public override dynamic UpdateRecipe(dynamic recipe, bool enableJsonExceptions = false)
        {
            // Follows the same pattern as UpdatePreset: it is bound at run time, the caller blocks
            // until the instrument replies, and a null reply becomes a TimeoutException.
            Task<dynamic> task = Task.Run(async () => await apexZInstrument.UpdateRecipe(recipe, enableJsonExceptions: enableJsonExceptions).ConfigureAwait(false));
            task.Wait();

            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }
    }
}
