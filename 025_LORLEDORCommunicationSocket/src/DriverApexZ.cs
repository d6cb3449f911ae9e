/*
 * Gives instrument drivers a shared base: a set of abstract get, change, update and control
 * operations that each concrete driver must supply, plus blocking wrappers that run an async
 * driver call on the thread pool and return its result synchronously. Subclasses pass a timeout
 * adjustment through the constructor, and it is added to the low-delay timeout each time that
 * value is read. The GetSafeAsyncResult overloads differ only in which extra arguments they
 * forward: a parameter, a timeout as int or int?, or none. All of them treat a null result as a
 * failed exchange with the instrument.
 */
using ApexZDriver.Communication.Concretes;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace LORLEDOR.Communication.Socket
{
    public abstract class DriverApexZ
    {
        /// <summary>
        /// Base value in milliseconds; reads go through LowDelayTimeout so that the adjustment is
        /// applied.
        /// </summary>
        private int _lowDelayTimeout = 1200;
        /// <summary>
        /// The setter stores the raw value and the getter adds TimeoutAdjustment on every read, so
        /// the adjustment is never compounded. With the default 1200 and an adjustment of 300,
        /// reads return 1500; after setting 1000 they return 1300.
        /// </summary>
        protected int LowDelayTimeout
        {
            get { return _lowDelayTimeout + TimeoutAdjustment; }
            set { _lowDelayTimeout = value; }
        }
        protected int TimeoutAdjustment;

        protected DriverApexZ(int timeoutAdjustment)
        {
            TimeoutAdjustment = timeoutAdjustment;
        }

        /// <summary>
        /// Runs the call on the thread pool and blocks until it ends, so it can be used from
        /// synchronous code without capturing the caller's context. A fault inside the call comes
        /// out of Wait as an AggregateException. A null result becomes a TimeoutException. When
        /// TResultType is a non-nullable value type the null check always passes, so that case
        /// never throws.
        /// </summary>
        protected virtual TResultType GetSafeAsyncResult<TFunctionParamType, TResultType>(Func<TFunctionParamType, bool, Task<TResultType>> asyncFunction, TFunctionParamType functionParam,
            bool enableJsonExceptions = false)
        {
            Task<TResultType> task = Task.Run(async () => await asyncFunction.Invoke(functionParam, enableJsonExceptions).ConfigureAwait(false));
            task.Wait();

            if (task.Result != null)
                return task.Result;

            throw new TimeoutException("There was a problem talking to the instrument.");
        }

        /// <summary>
        /// Uses the same blocking pattern as the overload above but also forwards timeout to the
        /// call; a timeout of 0 is passed through as is, and its meaning is left to the called
        /// function.
        /// </summary>
        protected virtual TResultType GetSafeAsyncResult<TFunctionParamType, TResultType>(Func<TFunctionParamType, int, bool, Task<TResultType>> asyncFunction, TFunctionParamType functionParam,
            int timeout = 0, bool enableJsonExceptions = false)
        {
            Task<TResultType> task = Task.Run(async () => await asyncFunction.Invoke(functionParam, timeout, enableJsonExceptions).ConfigureAwait(false));
            task.Wait();

            if (task.Result != null)
                return task.Result;

            throw new TimeoutException("There was a problem talking to the instrument.");
        }

        /// <summary>
        /// Here the int timeout is converted to int? when forwarded, so the called function always
        /// receives a value and never null, even with the default of 0.
        /// </summary>
        protected virtual TResultType GetSafeAsyncResult<TFunctionParamType, TResultType>(Func<TFunctionParamType, int?, bool, Task<TResultType>> asyncFunction, TFunctionParamType functionParam,
            int timeout = 0, bool enableJsonExceptions = false)
        {
            Task<TResultType> task = Task.Run(async () => await asyncFunction.Invoke(functionParam, timeout, enableJsonExceptions).ConfigureAwait(false));
            task.Wait();

            if (task.Result != null)
                return task.Result;

            throw new TimeoutException("There was a problem talking to the instrument.");
        }

        /// <summary>
        /// In this variant only the enableJsonExceptions flag reaches the call; a null result
        /// throws TimeoutException as in the other overloads.
        /// </summary>
        protected virtual T GetSafeAsyncResult<T>(Func<bool, Task<T>> asyncFunction,
            bool enableJsonExceptions = false)
        {
            Task<T> task = Task.Run(async () => await asyncFunction.Invoke(enableJsonExceptions).ConfigureAwait(false));
            task.Wait();

            if (task.Result != null)
                return task.Result;

            throw new TimeoutException("There was a problem talking to the instrument.");
        }

        /// <summary>
        /// Forwards only the timeout and the flag; blocking and null handling match the other
        /// overloads.
        /// </summary>
        protected virtual T GetSafeAsyncResult<T>(Func<int, bool, Task<T>> asyncFunction, int timeout = 0,
            bool enableJsonExceptions = false)
        {
            Task<T> task = Task.Run(async () => await asyncFunction.Invoke(timeout, enableJsonExceptions).ConfigureAwait(false));
            task.Wait();

            if (task.Result != null)
                return task.Result;

            throw new TimeoutException("There was a problem talking to the instrument.");
        }

        #region Get Abstract Methods
        /// <summary>
        /// Each operation below takes an enableJsonExceptions flag whose handling is left to the
        /// concrete driver; the loosely typed object and dynamic results let each driver return its
        /// own shapes.
        /// </summary>
        public abstract AutoDiscoverResponse GetAutoDiscoverResponse(bool enableJsonExceptions = false);
        public abstract dynamic GetCalibration(bool enableJsonExceptions = false);
        public abstract dynamic GetCurrentSettings(bool enableJsonExceptions = false);
        public abstract dynamic GetStatus(bool enableJsonExceptions = false);
        public abstract IList<object> GetHistoricSamples(int page, int pageSize, DateTime? startDateTime,
            DateTime? endDateTime, List<int> locations, bool enableJsonExceptions = false);
        public abstract int GetHistoricSampleCount(DateTime? startDateTime,
            DateTime? endDateTime, List<int> locations, bool enableJsonExceptions = false);
        public abstract int GetDataRecordsCount(bool enableJsonExceptions = false);
        public abstract DateTime? GetLastDataRecordTimestamp(bool enableJsonExceptions = false);
        public abstract object GetPreset(int presetNum, bool template, bool defaultPreset, bool enableJsonExceptions = false);
        public abstract object ChangeCurrentRoom(int roomNum = 0, bool enableJsonExceptions = false);
        public abstract object ChangeCurrentRecipe(int recNum = 0, bool enableJsonExceptions = false);
        public abstract object ChangeCurrentLocation(int locNum = 0, bool enableJsonExceptions = false);
        public abstract string ChangeCurrentBatch(string batch = "", bool enableJsonExceptions = false);
        public abstract object ChangeCurrentGroup(int groupNum, bool enableJsonExceptions = false);
        public abstract object ChangeCurrentPreset(int presetNum, bool enableJsonExceptions = false);
        public abstract object GetRecipe(int recNum, bool template, bool defaultRecipe, bool enableJsonExceptions = false);
        public abstract object GetLocation(int locNumber, bool enableJsonExceptions = false);
        public abstract object GetLocations(bool enableJsonExceptions = false);
        public abstract object GetGroup(int groupNum, bool includeDefault, bool includeTemplate, bool enableJsonExceptions = false);


        #endregion

        #region Set Abstract Methods
        public abstract object UpdateRecipe(object recipe, bool enableJsonExceptions = false);
        public abstract object UpdatePreset(object preset, bool enableJsonExceptions = false);
        public abstract dynamic UpdateCurrentSettings(object settings, bool enableJsonExceptions = false);
        #endregion

        /// <summary>
        /// Starts device connection.
        /// </summary>
        public abstract void Start(bool enableJsonExceptions = false);

        /// <summary>
        /// Stops device connection.
        /// </summary>
        public abstract void Stop(bool enableJsonExceptions = false);

        public abstract void UpdateClock(DateTime dateTime, bool enableJsonExceptions = false);

        public abstract void SetRemoteControl(bool value, bool enableJsonExceptions = false);
    }
}
