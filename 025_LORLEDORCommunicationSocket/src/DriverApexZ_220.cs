/*
 * Adapts a v220 ApexZ instrument object to the DriverApexZ base contract by turning each
 * asynchronous instrument call into a blocking one. Simple reads and changes go through the base
 * GetSafeAsyncResult helper with a timeout argument of either 0 or LowDelayTimeout. The other
 * calls run the instrument method on the thread pool with Task.Run, wait for it, and turn a null
 * result into a TimeoutException. Every call uses the one instrument instance stored by the
 * constructor, and the timeout adjustment is handed to the base class.
 */
namespace LORLEDOR.Communication.Socket
{
    using System;
    using System.Collections.Generic;
    using System.Threading.Tasks;

    /// <summary>
    /// Driver for ApexZ instruments (v220)
    /// </summary>
    public class DriverApexZ_220 : DriverApexZ
    {
        /// <summary>
        /// Target of every instrument call in this class; the constructor stores it without a null
        /// check.
        /// </summary>
        private readonly ApexZDriver.v220.ApexZInstrument apexZInstrument;

        /// <summary>
        /// Initializes a new instance of the <see cref="DriverApexZ_220"/> class.
        /// </summary>
        /// <param name="apexZInstrument">Instance to use when interacting with the
        /// ApexZ v220 instrument.</param>
        /// <param name="timeoutAdjustment">The amount of time (in milliseconds) to add to any normal timeout for subsequent instrument
        /// method invocations.</param>
        public DriverApexZ_220(ApexZDriver.v220.ApexZInstrument apexZInstrument, int timeoutAdjustment = 0)
            : base(timeoutAdjustment)
        {
            this.apexZInstrument = apexZInstrument;
        }

        /// <inheritdoc />
        public override object GetCurrentSettings(bool enableJsonExceptions = false)
        {
            // Timeout argument 0 is passed through to the helper; the v210 CurrentSettings type
            // argument fixes the result type the helper returns.
            return this.GetSafeAsyncResult<ApexZDriver.v210.Concretes.CurrentSettings>(this.apexZInstrument.GetCurrentSettings, 0, enableJsonExceptions);
        }

        /// <inheritdoc />
        public override IList<object> GetHistoricSamples(int page, int pageSize, DateTime? startDateTime, DateTime? endDateTime, List<int> locations, bool enableJsonExceptions = false)
        {
            // The timeout grows with page size but never drops below 2000: pageSize 50 gives
            // max(1000, 2000) = 2000, while pageSize 500 gives 10000. Running on the thread pool
            // means the awaited continuation does not need the caller's synchronization context
            // while the caller blocks on Wait.
            var task = Task.Run(async () => await this.apexZInstrument.GetHistoricSamples(page, pageSize, startDateTime, endDateTime, locations, Math.Max(pageSize * 20, 2000), enableJsonExceptions).ConfigureAwait(false));

            // Wait blocks the calling thread, and any exception thrown by the instrument call
            // surfaces here wrapped in an AggregateException.
            task.Wait();
            var value = task.Result;
            // A null result is the only failure signal checked here and is reported as a timeout;
            // an empty result passes through as an empty list.
            if (value == null)
            {
                throw new TimeoutException("There was a problem talking to the instrument.");
            }

            // Copying the elements into a new List<object> lets callers receive IList<object>
            // whatever the element type of the instrument's result.
            var list = new List<object>();
            list.AddRange(value);
            return list;
        }

        /// <inheritdoc />
        public override int GetHistoricSampleCount(DateTime? startDateTime, DateTime? endDateTime, List<int> locations, bool enableJsonExceptions = false)
        {
            // Timeout argument 0 is forwarded, unlike the size-based timeout used for fetching the
            // samples themselves.
            var task = Task.Run(async () => await this.apexZInstrument.GetHistoricSamplesCount(startDateTime, endDateTime, locations, 0, enableJsonExceptions).ConfigureAwait(false));

            task.Wait();
            var value = task.Result;
            if (value == null)
            {
                throw new TimeoutException("There was a problem talking to the instrument.");
            }

            // The null check above guarantees the nullable count has a value here.
            return value.Value;
        }

        /// <inheritdoc />
        public override int GetDataRecordsCount(bool enableJsonExceptions = false)
        {
            return this.GetSafeAsyncResult<int>(this.apexZInstrument.GetDataRecordsCount, 0, enableJsonExceptions);
        }

        /// <inheritdoc />
        public override DateTime? GetLastDataRecordTimestamp(bool enableJsonExceptions = false)
        {
            return this.GetSafeAsyncResult<DateTime?>(this.apexZInstrument.GetLastDataRecordTimestamp, 0, enableJsonExceptions);
        }

        /// <inheritdoc />
        public override object GetPreset(int presetNum, bool template, bool defaultPreset, bool enableJsonExceptions = false)
        {
            // The template and defaultPreset flags are forwarded unchanged along with timeout 0;
            // the null check below follows the same pattern as the other blocking calls.
            var task = Task.Run(async () => await this.apexZInstrument.GetPreset(presetNum, template, defaultPreset, 0, enableJsonExceptions).ConfigureAwait(false));
            task.Wait();

            var result = task.Result;
            if (result == null)
            {
                throw new TimeoutException("There was a problem talking to the instrument.");
            }

            return result;
        }

        /// <inheritdoc />
        public override object ChangeCurrentRoom(int roomNum = 0, bool enableJsonExceptions = false)
        {
            return null;
        }

        /// <inheritdoc />
        public override object ChangeCurrentLocation(int locNum = 0, bool enableJsonExceptions = false)
        {
            // This overload of the helper takes the location number as the argument passed before
            // the timeout of 0.
            return this.GetSafeAsyncResult(this.apexZInstrument.ChangeCurrentLocation, locNum, 0, enableJsonExceptions);
        }

        /// <inheritdoc />
        public override string ChangeCurrentBatch(string batch = "", bool enableJsonExceptions = false)
        {
            // The batch string, including the empty default, is forwarded unchanged.
            return this.GetSafeAsyncResult(this.apexZInstrument.ChangeCurrentBatch, batch, 0, enableJsonExceptions);
        }

        /// <inheritdoc />
        public override object ChangeCurrentGroup(int groupNum, bool enableJsonExceptions = false)
        {
            return this.GetSafeAsyncResult(this.apexZInstrument.ChangeCurrentGroup, groupNum, 0, enableJsonExceptions);
        }

        /// <inheritdoc />
        public override object ChangeCurrentPreset(int presetNum, bool enableJsonExceptions = false)
        {
            // Explicit type arguments name the int argument and the v200 Preset result returned to
            // the caller.
            return this.GetSafeAsyncResult<int, ApexZDriver.v200.Concretes.Preset>(this.apexZInstrument.ChangeCurrentPreset, presetNum, 0, enableJsonExceptions);
        }

        /// <inheritdoc />
        public override object GetRecipe(int recNum, bool template, bool defaultRecipe, bool enableJsonExceptions = false)
        {
            // Same blocking pattern as GetPreset, with the template and defaultRecipe flags
            // forwarded and timeout 0.
            var task = Task.Run(async () => await this.apexZInstrument.GetRecipe(recNum, template, defaultRecipe, 0, enableJsonExceptions).ConfigureAwait(false));
            task.Wait();

            var result = task.Result;
            if (result == null)
            {
                throw new TimeoutException("There was a problem talking to the instrument.");
            }

            return result;
        }

        /// <inheritdoc />
        public override object GetLocation(int locationNumber, bool enableJsonExceptions = false)
        {
            // Returns a single v200 Location for the given number, using timeout 0.
            return this.GetSafeAsyncResult<int, ApexZDriver.v200.Concretes.Location>(this.apexZInstrument.GetLocation, locationNumber, 0, enableJsonExceptions);
        }

        /// <inheritdoc />
        public override object GetLocations(bool enableJsonExceptions = false)
        {
            // Returns the whole location list, typed as an IList of v200 Location.
            return this.GetSafeAsyncResult<IList<ApexZDriver.v200.Concretes.Location>>(this.apexZInstrument.GetLocations, 0, enableJsonExceptions);
        }

        /// <inheritdoc />
        public override object GetGroup(int groupNum, bool includeDefault, bool includeTemplate, bool enableJsonExceptions = false)
        {
            // The includeDefault and includeTemplate flags are forwarded in that order, then
            // timeout 0.
            var task = Task.Run(async () => await this.apexZInstrument.GetGroup(groupNum, includeDefault, includeTemplate, 0, enableJsonExceptions).ConfigureAwait(false));
            task.Wait();

            var result = task.Result;
            if (result == null)
            {
                throw new TimeoutException("There was a problem talking to the instrument.");
            }

            return result;
        }

        /// <inheritdoc/>
        public override object UpdateRecipe(object recipe, bool enableJsonExceptions = false)
        {
            // The dynamic cast makes the UpdateRecipe overload be chosen at run time from the
            // argument's actual type; if none matches, the binder exception is raised inside the
            // task and reaches the caller through Wait. No timeout argument is passed, so the
            // instrument method's own default applies.
            var task = Task.Run<object>(async () => await this.apexZInstrument.UpdateRecipe((dynamic)recipe, enableJsonExceptions: enableJsonExceptions).ConfigureAwait(false));
            task.Wait();

            var result = task.Result;
            if (result == null)
            {
                throw new TimeoutException("There was a problem talking to the instrument.");
            }

            return result;
        }

        /// <inheritdoc/>
        public override object UpdatePreset(object preset, bool enableJsonExceptions = false)
        {
            // Same runtime-bound pattern as UpdateRecipe, applied to the preset object.
            var task = Task.Run<object>(async () => await this.apexZInstrument.UpdatePreset((dynamic)preset, enableJsonExceptions: enableJsonExceptions).ConfigureAwait(false));
            task.Wait();

            var result = task.Result;
            if (result == null)
            {
                throw new TimeoutException("There was a problem talking to the instrument.");
            }

            return result;
        }

        /// <inheritdoc/>
        public override object UpdateCurrentSettings(object settings, bool enableJsonExceptions = false)
        {
            // Same runtime-bound pattern as UpdateRecipe, applied to the settings object.
            var task = Task.Run<object>(async () => await this.apexZInstrument.UpdateCurrentSettings((dynamic)settings, enableJsonExceptions: enableJsonExceptions).ConfigureAwait(false));
            task.Wait();

            var result = task.Result;
            if (result == null)
            {
                throw new TimeoutException("There was a problem talking to the instrument.");
            }

            return result;
        }

        /// <inheritdoc />
        public override void Start(bool enableJsonExceptions = false)
        {
            // Uses LowDelayTimeout; the bool? result is discarded, so failures reach the caller
            // only through what the helper throws.
            this.GetSafeAsyncResult<int?, bool?>(this.apexZInstrument.Start, LowDelayTimeout, enableJsonExceptions);
        }

        /// <inheritdoc />
        public override void Stop(bool enableJsonExceptions = false)
        {
            // Mirrors Start, with the same LowDelayTimeout and discarded result.
            this.GetSafeAsyncResult<int?, bool?>(this.apexZInstrument.Stop, LowDelayTimeout, enableJsonExceptions);
        }

        public override ApexZDriver.Communication.Concretes.AutoDiscoverResponse GetAutoDiscoverResponse(bool enableJsonExceptions = false)
        {
            // Returns the instrument's InstrumentInfo property directly with no asynchronous call,
            // so enableJsonExceptions has no effect here.
            return this.apexZInstrument.InstrumentInfo;
        }

        public override object GetCalibration(bool enableJsonExceptions = false)
        {
            // Calibration is read with timeout 0, like the other plain reads.
            return this.GetSafeAsyncResult<ApexZDriver.v200.Concretes.Calibration>(this.apexZInstrument.GetCalibration, 0, enableJsonExceptions);
        }

        public override object GetStatus(bool enableJsonExceptions = false)
        {
            // Status, like Start and Stop, uses LowDelayTimeout rather than 0.
            return this.GetSafeAsyncResult<ApexZDriver.v200.Concretes.Status>(this.apexZInstrument.GetStatus, LowDelayTimeout, enableJsonExceptions);
        }

        public override void UpdateClock(DateTime dateTime, bool enableJsonExceptions = false)
        {
            // The DateTime is forwarded as given, with no time-zone conversion in this method.
            this.GetSafeAsyncResult<DateTime, bool?>(this.apexZInstrument.UpdateClock, dateTime, LowDelayTimeout, enableJsonExceptions);
        }

        public override void SetRemoteControl(bool value, bool enableJsonExceptions = false)
        {
            // The flag is forwarded with LowDelayTimeout, and the bool? result is ignored.
            this.GetSafeAsyncResult<bool, bool?>(this.apexZInstrument.SetRemoteControl, value, LowDelayTimeout, enableJsonExceptions);
        }

        public override object ChangeCurrentRecipe(int recNum = 0, bool enableJsonExceptions = false)
        {
            // Returns the v200 Recipe produced by the change, using timeout 0.
            return this.GetSafeAsyncResult<int, ApexZDriver.v200.Concretes.Recipe>(this.apexZInstrument.ChangeCurrentRecipe, recNum, 0, enableJsonExceptions);
        }
    }
}
