/*
 * Adapts an ApexZInstrument client to the DriverApexZ contract by turning its asynchronous calls
 * into blocking ones that return a result or throw. Simple reads and changes go through the
 * inherited GetSafeAsyncResult helper. Calls with several parameters instead run on Task.Run, wait
 * for completion, and raise TimeoutException when the instrument hands back null. The update
 * methods accept object and cast to dynamic, so the matching instrument overload is chosen at
 * runtime. The instrument is fixed in the constructor and shared by all of these calls.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using ApexZDriver.v230;
using ApexZDriver.v200.Concretes;
using ApexZDriver.v210.Concretes;
using ApexZDriver.v230.Concretes;
using CurrentSettings = ApexZDriver.v210.Concretes.CurrentSettings;

namespace LORLEDOR.Communication.Socket
{
    public class DriverApexZ_230 : DriverApexZ
    {
        /// <summary>
        /// The instrument client stays the same for the driver's lifetime; each overridden call
        /// forwards to it.
        /// </summary>
        private readonly ApexZInstrument apexZInstrument;

        /// <summary>
        /// timeoutAdjustment is passed straight to the base class, and this class does nothing else
        /// with it.
        /// </summary>
        public DriverApexZ_230(ApexZInstrument apexZInstrument, int timeoutAdjustment = 0) : base(timeoutAdjustment)
        {
            this.apexZInstrument = apexZInstrument;
        }

        public override object GetCurrentSettings(bool enableJsonExceptions = false)
        {
           // The 0 fills the same argument that Start, Stop, GetStatus, UpdateClock and
           // SetRemoteControl fill with LowDelayTimeout.
           return GetSafeAsyncResult<CurrentSettings>(apexZInstrument.GetCurrentSettings,0, enableJsonExceptions);
        }

        public override IList<object> GetHistoricSamples(int page, int pageSize, DateTime? startDateTime, DateTime? endDateTime, List<int> locations, bool enableJsonExceptions = false)
        {
            // Running the async call on the thread pool with ConfigureAwait(false) keeps the
            // blocking Wait from needing the caller's synchronization context. Any fault from the
            // instrument surfaces from Wait as an AggregateException.
            var task = Task.Run(async () =>
            {
                // The extra argument grows with the page size but has a floor of 2000. For
                // example, pageSize 50 gives max(1000, 2000) = 2000, and pageSize 500 gives 10000.
                return await apexZInstrument.GetHistoricSamples(page, pageSize, startDateTime, endDateTime, locations, Math.Max(pageSize*20,2000), enableJsonExceptions).ConfigureAwait(false);
            });
            task.Wait();
            var result = task.Result;
            // A null result is reported as a communication timeout rather than being returned as
            // an empty list.
            if (result == null)
                throw new TimeoutException("There was a problem talking to the instrument.");
            // The typed results are copied into a List<object>, because the override must return
            // IList<object> and a typed list cannot be returned as that interface.
            var retList = new List<object>();
            retList.AddRange(result);
            return retList;
        }

        public override int GetHistoricSampleCount(DateTime? startDateTime, DateTime? endDateTime, List<int> locations, bool enableJsonExceptions = false)
        {
            var task = Task.Run(async () =>
            {
                return await apexZInstrument.GetHistoricSamplesCount(startDateTime, endDateTime, locations, 0, enableJsonExceptions).ConfigureAwait(false);
            });
            task.Wait();
            var result = task.Result;
            if (result == null)
                throw new TimeoutException("There was a problem talking to the instrument.");
            // The count is a nullable int here, so Value is read only after the null check above.
            return result.Value;
        }
        public override int GetDataRecordsCount(bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<int>(apexZInstrument.GetDataRecordsCount,0, enableJsonExceptions);
        }

        public override DateTime? GetLastDataRecordTimestamp(bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<DateTime?>(apexZInstrument.GetLastDataRecordTimestamp,0, enableJsonExceptions);
        }

        public override object GetPreset(int presetNum, bool template, bool defaultPreset, bool enableJsonExceptions = false)
        {
            var task = Task.Run(async () =>
            {
                return await apexZInstrument.GetPreset(presetNum, template, defaultPreset, 0, enableJsonExceptions).ConfigureAwait(false);
            });
            task.Wait();
            // The null-coalescing throw gives the same timeout error as GetHistoricSamples, but
            // the payload is returned untyped as object.
            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }

        public override object ChangeCurrentRoom(int roomNum = 0, bool enableJsonExceptions = false)
        {
            // No instrument call is made here, and the result is always null.
            return null;
        }

        public override object ChangeCurrentLocation(int locNum = 0, bool enableJsonExceptions = false)
        {
            // In this overload of the helper, the first type argument is the request value and the
            // second is the result type returned to the caller.
            return GetSafeAsyncResult<int, Location>(apexZInstrument.ChangeCurrentLocation,locNum,0, enableJsonExceptions);
        }

        public override string ChangeCurrentBatch(string batch = "", bool enableJsonExceptions = false)
        {
            // The batch string is sent as given, and the result is whatever string the instrument
            // returns.
            return GetSafeAsyncResult<string, string>(apexZInstrument.ChangeCurrentBatch,batch,0, enableJsonExceptions);
        }
        public override object ChangeCurrentGroup(int groupNum, bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<int, Group>(apexZInstrument.ChangeCurrentGroup, groupNum, 0, enableJsonExceptions);
        }

        public override object ChangeCurrentPreset(int presetNum, bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<int, Preset>(apexZInstrument.ChangeCurrentPreset,presetNum, 0, enableJsonExceptions);
        }

        public override object GetRecipe(int recNum, bool template, bool defaultRecipe, bool enableJsonExceptions = false)
        {
            var task = Task.Run(async () =>
            {
                return await apexZInstrument.GetRecipe(recNum, template, defaultRecipe, 0, enableJsonExceptions).ConfigureAwait(false);
            });
            task.Wait();
            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }

        public override object GetLocation(int locationNumber, bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<int, Location>(apexZInstrument.GetLocation,locationNumber,0, enableJsonExceptions);
        }

        public override object GetLocations(bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<IList<Location>>(apexZInstrument.GetLocations,0, enableJsonExceptions);
        }
        public override object GetGroup(int groupNum, bool includeDefault, bool includeTemplate, bool enableJsonExceptions = false)
        {
            var task = Task.Run(async () =>
            {
                return await apexZInstrument.GetGroup(groupNum, includeDefault, includeTemplate, 0, enableJsonExceptions).ConfigureAwait(false);
            });
            task.Wait();
            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }
        public override object UpdateRecipe(object recipe, bool enableJsonExceptions = false)
        {
            var task = Task.Run<object>(async () =>
            {
                // The dynamic cast makes overload resolution on UpdateRecipe use the runtime type
                // of recipe. If no overload fits, the binder exception is thrown inside the task
                // and reaches the caller through Wait. Task.Run<object> is needed because the
                // awaited expression is dynamic.
                return await apexZInstrument.UpdateRecipe((dynamic)recipe, enableJsonExceptions: enableJsonExceptions).ConfigureAwait(false);
            });
            task.Wait();
            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }

        public override object UpdatePreset(object preset, bool enableJsonExceptions = false)
        {
            var task = Task.Run<object>(async () =>
            {
                // As with UpdateRecipe, the instrument overload is chosen from the runtime type of
                // preset.
                return await apexZInstrument.UpdatePreset((dynamic)preset, enableJsonExceptions: enableJsonExceptions).ConfigureAwait(false);
            });
            task.Wait();
            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }
        public override object UpdateCurrentSettings(object settings, bool enableJsonExceptions = false)
        {
            var task = Task.Run<object>(async () =>
            {
                // Settings of a type that has no matching UpdateCurrentSettings overload fail at
                // runtime, not at compile time.
                return await apexZInstrument.UpdateCurrentSettings((dynamic)settings, enableJsonExceptions: enableJsonExceptions).ConfigureAwait(false);
            });
            task.Wait();
            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }
        public override void Start(bool enableJsonExceptions = false)
        {
            // The bool? result is discarded, so a completed call gives the caller no sign of
            // success. Only exceptions from the helper reach the caller.
            GetSafeAsyncResult<int?, bool?>(apexZInstrument.Start, LowDelayTimeout, enableJsonExceptions);
        }

        public override void Stop(bool enableJsonExceptions = false)
        {
            GetSafeAsyncResult<int?, bool?>(apexZInstrument.Stop, LowDelayTimeout, enableJsonExceptions);
        }

        public override ApexZDriver.Communication.Concretes.AutoDiscoverResponse GetAutoDiscoverResponse(bool enableJsonExceptions = false)
        {
            // This value is read directly from the instrument with no task, wait or null check, so
            // enableJsonExceptions has no effect here.
            return apexZInstrument.InstrumentInfo;
        }

        public override object GetCalibration(bool enableJsonExceptions = false)
        {
            // The fully qualified v200 type selects that version's Calibration among the imported
            // namespaces.
            return GetSafeAsyncResult<ApexZDriver.v200.Concretes.Calibration>(apexZInstrument.GetCalibration, 0, enableJsonExceptions);
        }

        public override object GetStatus(bool enableJsonExceptions = false)
        {
            // Status polling uses LowDelayTimeout, whereas the other reads pass 0.
            return GetSafeAsyncResult<ApexZDriver.v200.Concretes.Status>(apexZInstrument.GetStatus, LowDelayTimeout, enableJsonExceptions);
        }

        public override void UpdateClock(DateTime dateTime, bool enableJsonExceptions = false)
        {
            // The clock value is forwarded unchanged, and the helper's bool? result is dropped.
            GetSafeAsyncResult<DateTime, bool?>(apexZInstrument.UpdateClock, dateTime, LowDelayTimeout, enableJsonExceptions);
        }

        public override void SetRemoteControl(bool value, bool enableJsonExceptions = false)
        {
            GetSafeAsyncResult<bool, bool?>(apexZInstrument.SetRemoteControl, value, LowDelayTimeout, enableJsonExceptions);
        }

        public override object ChangeCurrentRecipe(int recNum = 0, bool enableJsonExceptions = false)
        {
            // The v230 Recipe type is named explicitly, while ChangeCurrentPreset and
            // ChangeCurrentGroup use unqualified result types.
            return GetSafeAsyncResult<int, ApexZDriver.v230.Concretes.Recipe>(apexZInstrument.ChangeCurrentRecipe, recNum, 0, enableJsonExceptions);
        }
    }
}
