/*
 * Adapts a version-specific instrument client to the synchronous, mostly dynamic-typed API of the
 * DriverApexZ base class. Simple reads and commands delegate to the base helper
 * GetSafeAsyncResult, passing the instrument's async method group, any argument, an optional
 * LowDelayTimeout and the enableJsonExceptions flag. Historic samples, sample counts, recipe reads
 * and recipe updates instead run the async call on the thread pool, block until it finishes, and
 * turn a null result into a TimeoutException. Group, preset and current-settings updates are
 * answered with null without contacting the instrument.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using ApexZDriver.Communication;
using ApexZDriver.Communication.Concretes;
using ApexZDriver.Instrument;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;

// ReSharper disable once CheckNamespace
namespace LORLEDOR.Communication.Socket
{
    public class DriverApexZ_101: DriverApexZ
    {
        /// <summary>
        /// The single instrument client that every call in this class goes through; it is set once
        /// in the constructor.
        /// </summary>
        private readonly ApexZDriver.v101.ApexZInstrument apexZInstrument;

        /// <summary>
        /// timeoutAdjustment is passed on unchanged to the base class.
        /// </summary>
        public DriverApexZ_101(ApexZDriver.v101.ApexZInstrument apexZInstrument, int timeoutAdjustment=0):base(timeoutAdjustment)
        {
            this.apexZInstrument = apexZInstrument;
        }
        
        public override dynamic GetCalibration(bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<ApexZDriver.v101.Concretes.Calibration>(apexZInstrument.GetCalibration,enableJsonExceptions:enableJsonExceptions);
        }

        public override dynamic GetCurrentSettings(bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<ApexZDriver.v101.Concretes.CurrentSettings>(apexZInstrument.GetCurrentSettings, enableJsonExceptions:enableJsonExceptions);
        }

        public override dynamic GetStatus(bool enableJsonExceptions = false)
        {
            // Status uses LowDelayTimeout, unlike calibration and current-settings reads, which
            // leave the timeout argument at the helper's own default.
            return GetSafeAsyncResult<ApexZDriver.v101.Concretes.Status>(apexZInstrument.GetStatus,timeout:LowDelayTimeout, enableJsonExceptions:enableJsonExceptions);
        }

        public override IList<dynamic> GetHistoricSamples(int page, int pageSize, DateTime? startDateTime, DateTime? endDateTime, List<int> locations, bool enableJsonExceptions=false)
        {
            // Task.Run with ConfigureAwait(false), followed by a blocking Wait, keeps the
            // continuation off the caller's synchronization context. An exception thrown inside
            // the task reaches the caller wrapped in an AggregateException from Wait.
            var task = Task.Run(async () =>
            {
                // The read timeout grows with page size. A page size of 50 gives 1000, so the
                // floor of 2000 is used, while a page size of 500 gives 10000.
                return await apexZInstrument.GetHistoricSamples(page, pageSize, startDateTime, endDateTime, locations, Math.Max(pageSize * 20, 2000),enableJsonExceptions).ConfigureAwait(false);
            });
            task.Wait();
            var samples = task.Result;
            // A null result, rather than an exception, is the signal that the instrument did not
            // answer. It is reported as a TimeoutException.
            if (samples == null)
                throw new TimeoutException("There was a problem talking to the instrument.");

            // Copies the typed samples into a List<dynamic> so the return type matches the base
            // signature.
            var retVal = new List<dynamic>();
            retVal.AddRange(samples);

            return retVal;
        }
        
        public override int GetHistoricSampleCount(DateTime? startDateTime, DateTime? endDateTime, List<int> locations, bool enableJsonExceptions=false)
        {
            var task = Task.Run(async () =>
            {
                return await apexZInstrument.GetHistoricSamplesCount(startDateTime, endDateTime, locations, enableJsonExceptions:enableJsonExceptions).ConfigureAwait(false);
            });
            task.Wait();
            var count = task.Result;
            // GetHistoricSamplesCount yields a nullable int. Null is treated as a failed exchange,
            // so Value is only read when a count arrived.
            if (count == null)
                throw new TimeoutException("There was a problem talking to the instrument.");

            return count.Value;
        }

        public override int GetDataRecordsCount(bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<int>(apexZInstrument.GetDataRecordsCount, enableJsonExceptions:enableJsonExceptions);
        }

        public override DateTime? GetLastDataRecordTimestamp(bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<DateTime?>(apexZInstrument.GetLastDataRecordTimestamp, enableJsonExceptions:enableJsonExceptions);
        }

        public override dynamic GetPreset(int presetNum, bool includeDefault, bool defaultPreset, bool enableJsonExceptions = false)
        {
            // Returns null without contacting the instrument, as do ChangeCurrentGroup,
            // ChangeCurrentPreset, UpdatePreset, UpdateCurrentSettings and GetGroup.
            return null;
        }

        public override dynamic ChangeCurrentRoom(int roomNum=0, bool enableJsonExceptions = false)
        {
            // The two type arguments give the argument type and the result type. The room number
            // is forwarded to the instrument's ChangeCurrentRoom.
            return GetSafeAsyncResult<int, ApexZDriver.v101.Concretes.Room>(apexZInstrument.ChangeCurrentRoom, roomNum,  enableJsonExceptions:enableJsonExceptions);
        }

        public override dynamic ChangeCurrentRecipe(int recNum=0, bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<int, ApexZDriver.v101.Concretes.Recipe>(apexZInstrument.ChangeCurrentRecipe, recNum, enableJsonExceptions:enableJsonExceptions);
        }

        public override dynamic ChangeCurrentLocation(int locNum = 0, bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<int, ApexZDriver.v101.Concretes.Location>(apexZInstrument.ChangeCurrentLocation, locNum,  enableJsonExceptions:enableJsonExceptions);
        }

        public override string ChangeCurrentBatch(string batch = "", bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<string, string>(apexZInstrument.ChangeCurrentBatch, batch, enableJsonExceptions:enableJsonExceptions);
        }
        
        public override dynamic ChangeCurrentGroup(int groupNum, bool enableJsonExceptions = false)
        {
            return null;
        }

        public override dynamic ChangeCurrentPreset(int presetNum, bool enableJsonExceptions = false)
        {
            return null;
        }

        public override dynamic GetRecipe(int recNum, bool includeDefault, bool defaultRecipe, bool enableJsonExceptions = false)
        {
            var task = Task.Run(async () => { return await apexZInstrument.GetRecipe(recNum, includeDefault, defaultRecipe, enableJsonExceptions:enableJsonExceptions).ConfigureAwait(false); });
            task.Wait();
            // The null-coalescing throw gives the same TimeoutException as the historic-sample
            // methods when no recipe comes back.
            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }

        public override dynamic GetLocation(int locationNumber, bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<int, ApexZDriver.v101.Concretes.Location>(apexZInstrument.GetLocation, locationNumber, enableJsonExceptions:enableJsonExceptions);
        }

        public override dynamic GetLocations(bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<IList<ApexZDriver.v101.Concretes.Location>>(apexZInstrument.GetLocations, enableJsonExceptions:enableJsonExceptions);
        }
        
        public override dynamic UpdateRecipe(dynamic recipe, bool enableJsonExceptions = false)
        {
            // Because recipe is dynamic, the call is bound at run time. The explicit dynamic type
            // argument fixes the task's result type.
            var task = Task.Run<dynamic>(async () => { return await apexZInstrument.UpdateRecipe(recipe,enableJsonExceptions: enableJsonExceptions).ConfigureAwait(false); });
            task.Wait();
            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }
        
        public override dynamic UpdatePreset(dynamic preset, bool enableJsonExceptions = false)
        {
            return null;
        }
        
        public override dynamic UpdateCurrentSettings(dynamic settings, bool enableJsonExceptions = false)
        {
            return null;
        }

        public override void Start(bool enableJsonExceptions=false)
        {
            // The bool? result of the helper is discarded, so Start reports nothing to the caller
            // apart from any exception. Stop follows the same pattern.
            GetSafeAsyncResult<int?, bool?>(apexZInstrument.Start,LowDelayTimeout,  enableJsonExceptions);
        }
        
        public override void Stop(bool enableJsonExceptions=false)
        {
            GetSafeAsyncResult<int?, bool?>(apexZInstrument.Stop, LowDelayTimeout, enableJsonExceptions);
        }
        
        public override void UpdateClock(DateTime dateTime,  bool enableJsonExceptions = false)
        {
            // The requested time is forwarded with LowDelayTimeout, and the bool? result is
            // discarded.
            GetSafeAsyncResult<DateTime, bool?>(apexZInstrument.UpdateClock, dateTime, LowDelayTimeout, enableJsonExceptions);
        }

        public override AutoDiscoverResponse GetAutoDiscoverResponse(bool enableJsonExceptions = false)
        {
            // Reads the client's InstrumentInfo property directly, so enableJsonExceptions is not
            // used here.
            return apexZInstrument.InstrumentInfo;
        }

        public override dynamic GetGroup(int groupNum, bool includeDefault, bool includeTemplate, bool enableJsonExceptions = false)
        {
            return null;
        }

        public override void SetRemoteControl(bool value, bool enableJsonExceptions = false)
        {
            // The on/off value is forwarded with LowDelayTimeout, and the bool? result is
            // discarded.
            GetSafeAsyncResult<bool, bool?>(apexZInstrument.SetRemoteControl, value, LowDelayTimeout, enableJsonExceptions);
        }
    }
}
