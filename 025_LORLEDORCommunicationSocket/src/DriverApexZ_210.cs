/*
 * Turns the asynchronous calls of one ApexZInstrument into the synchronous overrides that
 * DriverApexZ declares, so callers get plain results from a blocking call. Most methods hand an
 * instrument method group to the inherited GetSafeAsyncResult along with an optional argument, a
 * numeric value and the JSON exception flag. That value is 0, or LowDelayTimeout for Start, Stop,
 * GetStatus, UpdateClock and SetRemoteControl. The other methods run the call through Task.Run,
 * block on it, and turn a null result into a TimeoutException. No state is shared beyond the
 * instrument held from construction.
 */
#region Using Directives

using ApexZDriver.v200.Concretes;
using ApexZDriver.v210;
using ApexZDriver.v210.Concretes;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using CurrentSettings = ApexZDriver.v210.Concretes.CurrentSettings;

#endregion Using Directives

namespace LORLEDOR.Communication.Socket
{
    #region Public Classes

    public class DriverApexZ_210 : DriverApexZ
    {
        #region Private Fields

        /// <summary>
        /// The single target of every request; it is assigned once in the constructor and never
        /// checked for null.
        /// </summary>
        private readonly ApexZInstrument apexZInstrument;

        #endregion Private Fields

        #region Public Constructors

        /// <summary>
        /// timeoutAdjustment only goes to the base constructor, defaulting to 0.
        /// </summary>
        public DriverApexZ_210(ApexZInstrument apexZInstrument, int timeoutAdjustment = 0) : base(timeoutAdjustment)
        {
            this.apexZInstrument = apexZInstrument;
        }

        #endregion Public Constructors

        #region Public Methods

        public override object GetCurrentSettings(bool enableJsonExceptions = false)
        {
            // The type argument resolves to the v210 CurrentSettings through the alias in the
            // using directives, not the v200 type.
            return GetSafeAsyncResult<CurrentSettings>(apexZInstrument.GetCurrentSettings, 0, enableJsonExceptions);
        }

        public override IList<object> GetHistoricSamples(int page, int pageSize, DateTime? startDateTime, DateTime? endDateTime, List<int> locations, bool enableJsonExceptions = false)
        {
            // Task.Run moves the async call to the thread pool, and ConfigureAwait(false) avoids
            // resuming on the caller's context, so the blocking Wait below cannot stall on that
            // context. The sixth argument grows with page size but never drops below 2000:
            // pageSize 50 gives Math.Max(1000, 2000) = 2000, and pageSize 200 gives 4000.
            var task = Task.Run(async () => await apexZInstrument.GetHistoricSamples(page, pageSize, startDateTime, endDateTime, locations, Math.Max(pageSize * 20, 2000), enableJsonExceptions).ConfigureAwait(false));
            // Wait rethrows a faulted call as an AggregateException, so only a null result reaches
            // the check below.
            task.Wait();
            var result = task.Result;

            // Null is read as a failed exchange, but an empty list is not null and comes back as
            // an empty result.
            if (result == null)
                throw new TimeoutException("There was a problem talking to the instrument.");

            // Copying into List<object> matches the IList<object> return type; the null check must
            // come first because AddRange on null would throw.
            var objList = new List<object>();
            objList.AddRange(result);
            return objList;
        }

        public override int GetHistoricSampleCount(DateTime? startDateTime, DateTime? endDateTime, List<int> locations, bool enableJsonExceptions = false)
        {
            // The count arrives as a nullable value, so null becomes a TimeoutException and
            // anything else is unwrapped with Value.
            var task = Task.Run(async () => await apexZInstrument.GetHistoricSamplesCount(startDateTime, endDateTime, locations, 0, enableJsonExceptions).ConfigureAwait(false));
            task.Wait();
            var result = task.Result;

            if (result == null)
                throw new TimeoutException("There was a problem talking to the instrument.");

            return result.Value;
        }

        public override int GetDataRecordsCount(bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<int>(apexZInstrument.GetDataRecordsCount, 0, enableJsonExceptions);
        }

        public override DateTime? GetLastDataRecordTimestamp(bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<DateTime?>(apexZInstrument.GetLastDataRecordTimestamp, 0, enableJsonExceptions);
        }

        public override object GetPreset(int presetNum, bool template, bool defaultPreset, bool enableJsonExceptions = false)
        {
            var task = Task.Run(async () => await apexZInstrument.GetPreset(presetNum, template, defaultPreset, 0, enableJsonExceptions).ConfigureAwait(false));
            task.Wait();
            // The ?? throw form does the same null-to-TimeoutException mapping as above in one
            // expression.
            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }

        public override object ChangeCurrentRoom(int roomNum = 0, bool enableJsonExceptions = false)
        {
            // Returns null without contacting the instrument, whatever room number is passed.
            return null;
        }

        public override object ChangeCurrentLocation(int locNum = 0, bool enableJsonExceptions = false)
        {
            // With two type arguments, the first is the type of the value passed to the instrument
            // and the second is the result type.
            return GetSafeAsyncResult<int, Location>(apexZInstrument.ChangeCurrentLocation, locNum, 0, enableJsonExceptions);
        }

        public override string ChangeCurrentBatch(string batch = "", bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<string, string>(apexZInstrument.ChangeCurrentBatch, batch, 0, enableJsonExceptions);
        }

        public override object ChangeCurrentGroup(int groupNum, bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<int, Group>(apexZInstrument.ChangeCurrentGroup, groupNum, 0, enableJsonExceptions);
        }

        public override object ChangeCurrentPreset(int presetNum, bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<int, Preset>(apexZInstrument.ChangeCurrentPreset, presetNum, 0, enableJsonExceptions);
        }

        public override object GetRecipe(int recNum, bool template, bool defaultRecipe, bool enableJsonExceptions = false)
        {
            var task = Task.Run(async () => await apexZInstrument.GetRecipe(recNum, template, defaultRecipe, 0, enableJsonExceptions).ConfigureAwait(false));
            task.Wait();
            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }

        public override object GetLocation(int locationNumber, bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<int, Location>(apexZInstrument.GetLocation, locationNumber, 0, enableJsonExceptions);
        }

        public override object GetLocations(bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<IList<Location>>(apexZInstrument.GetLocations, 0, enableJsonExceptions);
        }

        public override object GetGroup(int groupNum, bool includeDefault, bool includeTemplate, bool enableJsonExceptions = false)
        {
            var task = Task.Run(async () => await apexZInstrument.GetGroup(groupNum, includeDefault, includeTemplate, 0, enableJsonExceptions).ConfigureAwait(false));
            task.Wait();
            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }

        public override object UpdateRecipe(object recipe, bool enableJsonExceptions = false)
        {
            // Casting to dynamic picks the UpdateRecipe overload at run time from the object's
            // actual type, and an object with no matching overload fails at binding.
            // Task.Run<object> gives the dynamic result a static type, and the named argument
            // leaves any parameters before it at their defaults.
            var task = Task.Run<object>(async () => await apexZInstrument.UpdateRecipe((dynamic)recipe, enableJsonExceptions: enableJsonExceptions).ConfigureAwait(false));
            task.Wait();
            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }

        public override object UpdatePreset(object preset, bool enableJsonExceptions = false)
        {
            // Same run-time overload choice as UpdateRecipe, applied to the preset object.
            var task = Task.Run<object>(async () => await apexZInstrument.UpdatePreset((dynamic)preset, enableJsonExceptions: enableJsonExceptions).ConfigureAwait(false));
            task.Wait();
            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }

        public override object UpdateCurrentSettings(object settings, bool enableJsonExceptions = false)
        {

            // Same run-time overload choice, applied to the settings object.
            var task = Task.Run<object>(async () => await apexZInstrument.UpdateCurrentSettings((dynamic)settings, enableJsonExceptions: enableJsonExceptions).ConfigureAwait(false));
            task.Wait();
            return task.Result ?? throw new TimeoutException("There was a problem talking to the instrument.");
        }

        public override void Start(bool enableJsonExceptions = false)
        {
            // The type arguments are the parameter and result types of Start; the result is thrown
            // away, so this method reports nothing back.
            GetSafeAsyncResult<int?, bool?>(apexZInstrument.Start, LowDelayTimeout, enableJsonExceptions);
        }

        public override void Stop(bool enableJsonExceptions = false)
        {
            // Mirrors Start, and its result is also ignored.
            GetSafeAsyncResult<int?, bool?>(apexZInstrument.Stop, LowDelayTimeout, enableJsonExceptions);
        }

        public override ApexZDriver.Communication.Concretes.AutoDiscoverResponse GetAutoDiscoverResponse(bool enableJsonExceptions = false)
        {
            // Returns a property already held by the instrument with no request made, so
            // enableJsonExceptions has no effect here.
            return apexZInstrument.InstrumentInfo;
        }

        public override object GetCalibration(bool enableJsonExceptions = false)
        {
            // The Calibration and Status types here are named with their full v200 path, beside
            // the v210 types used elsewhere.
            return GetSafeAsyncResult<ApexZDriver.v200.Concretes.Calibration>(apexZInstrument.GetCalibration, 0, enableJsonExceptions);
        }

        public override object GetStatus(bool enableJsonExceptions = false)
        {
            return GetSafeAsyncResult<ApexZDriver.v200.Concretes.Status>(apexZInstrument.GetStatus, LowDelayTimeout, enableJsonExceptions);
        }

        public override void UpdateClock(DateTime dateTime, bool enableJsonExceptions = false)
        {
            // The requested DateTime is passed through unchanged, and the bool? result is
            // discarded.
            GetSafeAsyncResult<DateTime, bool?>(apexZInstrument.UpdateClock, dateTime, LowDelayTimeout, enableJsonExceptions);
        }

        public override void SetRemoteControl(bool value, bool enableJsonExceptions = false)
        {
            // Passes the flag straight to the instrument; as with Start, nothing is returned to
            // the caller.
            GetSafeAsyncResult<bool, bool?>(apexZInstrument.SetRemoteControl, value, LowDelayTimeout, enableJsonExceptions);
        }

        public override object ChangeCurrentRecipe(int recNum = 0, bool enableJsonExceptions = false)
        {
            // Uses the v200 Recipe type for the result.
            return GetSafeAsyncResult<int, ApexZDriver.v200.Concretes.Recipe>(apexZInstrument.ChangeCurrentRecipe, recNum, 0, enableJsonExceptions);
        }

        #endregion Public Methods
    }

    #endregion Public Classes
}
