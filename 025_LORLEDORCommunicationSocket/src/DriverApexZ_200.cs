/*
 * Adapts an ApexZInstrument client to the synchronous DriverApexZ contract. Each override either
 * hands the instrument's async method to the base helper GetSafeAsyncResult, or runs the call on
 * the thread pool with Task.Run, blocks on Wait, reads Result through dynamic and turns a null
 * result into a TimeoutException. The instrument given to the constructor is the only state the
 * class keeps. Results leave as object or IList<object>, so callers must cast them back to the
 * v200 concrete types such as Preset, Recipe or Location.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using ApexZDriver.v200;
using ApexZDriver.v200.Concretes;
using ApexZDriver.Communication.Concretes;
using CurrentSettings = ApexZDriver.v200.Concretes.CurrentSettings;
using Location = ApexZDriver.v200.Concretes.Location;

namespace LORLEDOR.Communication.Socket {
	public class DriverApexZ_200 : DriverApexZ {

		/// <summary>
		/// Every instrument-backed method goes through this one client, so all requests from this
		/// driver share its connection settings.
		/// </summary>
		private readonly ApexZInstrument apexZInstrument;

		/// <summary>
		/// timeoutAdjustment is handed to the base constructor unchanged; this class does not use
		/// it itself.
		/// </summary>
		public DriverApexZ_200(ApexZInstrument apexZInstrument, int timeoutAdjustment = 0) : base(timeoutAdjustment) {
			this.apexZInstrument = apexZInstrument;
		}
		
		public override object GetCurrentSettings(bool enableJsonExceptions = false) {
			return GetSafeAsyncResult<CurrentSettings>(apexZInstrument.GetCurrentSettings, enableJsonExceptions: enableJsonExceptions);
		}

		public override IList<object> GetHistoricSamples(int page, int pageSize, DateTime? startDateTime, DateTime? endDateTime, List<int> locations, bool enableJsonExceptions = false) {

			// The timeout grows with page size but never drops below 2000: pageSize 50 gives
			// max(1000, 2000) = 2000, while pageSize 500 gives max(10000, 2000) = 10000.
			Task task = Task.Run(
				async () => await apexZInstrument.GetHistoricSamples(
						page: page,
						pageSize: pageSize,
						startDateTime: startDateTime,
						endDateTime: endDateTime,
						locations: locations,
						timeout: Math.Max(pageSize * 20, 2000),			
					    enableJsonExceptions: enableJsonExceptions
					).ConfigureAwait(false));
			
			// Wait blocks the calling thread until the request ends; if the task faulted, Wait
			// rethrows the fault wrapped in an AggregateException.
			task.Wait();

			// task is declared as a plain Task, so Result is reached through dynamic and converted
			// to IList<SimplifiedSample> when this line runs.
			IList<SimplifiedSample> data = ((dynamic) task).Result;

			// A null result is reported as a timeout, so callers cannot tell an unanswered request
			// from any other null reply.
			if (data == null) {
				throw new System.TimeoutException("There was a problem talking to the instrument.");
			}
			
			// The samples are copied into a new List<object> to match the base signature; the list
			// keeps their order.
			List<object> ret = new List<object>();
			ret.AddRange(data);
			return ret;
		}

		public override int GetHistoricSampleCount(DateTime? startDateTime, DateTime? endDateTime, List<int> locations, bool enableJsonExceptions = false) {

			Task task = Task.Run(async () => await apexZInstrument.GetHistoricSamplesCount(startDateTime, endDateTime, locations, enableJsonExceptions: enableJsonExceptions).ConfigureAwait(false));
			task.Wait();

			// A count of zero is a valid answer; only a missing value counts as a failure.
			int? value = ((dynamic) task).Result;

			if (!value.HasValue) {
				throw new System.TimeoutException("There was a problem talking to the instrument.");
			}
			
			return value.Value;
		}

		public override int GetDataRecordsCount(bool enableJsonExceptions = false) {
			// No timeout is passed here, unlike Start, Stop, GetStatus, UpdateClock and
			// SetRemoteControl, which pass LowDelayTimeout.
			return GetSafeAsyncResult<int>(apexZInstrument.GetDataRecordsCount, enableJsonExceptions: enableJsonExceptions);
		}

		public override DateTime? GetLastDataRecordTimestamp(bool enableJsonExceptions = false) {
			return GetSafeAsyncResult<DateTime?>(apexZInstrument.GetLastDataRecordTimestamp, enableJsonExceptions: enableJsonExceptions);
		}
		
		public override object GetPreset(int presetNum, bool includeDefault, bool defaultPreset, bool enableJsonExceptions = false) {

			Task task = Task.Run(
				async () => await apexZInstrument.GetPreset(
					presetNum: presetNum, 
					includeDefault: includeDefault, 
                    defaultPreset: defaultPreset, 
					enableJsonExceptions: enableJsonExceptions).ConfigureAwait(false));

             // Same blocking pattern as GetHistoricSamples: wait, read Result dynamically, then
             // treat null as a timeout.
             task.Wait();
            Preset data = ((dynamic)task).Result;
		
			if (data == null) {
				throw new System.TimeoutException("There was a problem talking to the instrument.");
			}
			
			return data;
		}
		
		/// <summary>
		/// Returns null without contacting the instrument, whatever roomNum is.
		/// </summary>
		public override object ChangeCurrentRoom(int roomNum = 0, bool enableJsonExceptions = false) {
			return null;
		}
		
		public override object ChangeCurrentRecipe(int recNum = 0, bool enableJsonExceptions = false) {			
			// The first type argument is the argument passed to the instrument call and the second
			// is the result type.
			return GetSafeAsyncResult<int, Recipe>(apexZInstrument.ChangeCurrentRecipe, recNum, enableJsonExceptions: enableJsonExceptions);
		}

		public override object ChangeCurrentLocation(int locNum = 0, bool enableJsonExceptions = false) {			
			return GetSafeAsyncResult<int, Location>(apexZInstrument.ChangeCurrentLocation, locNum, enableJsonExceptions: enableJsonExceptions);
		}

		public override string ChangeCurrentBatch(string batch = "", bool enableJsonExceptions = false) {
			// The batch text, empty by default, is passed straight to the instrument.
			return GetSafeAsyncResult<string, string>(apexZInstrument.ChangeCurrentBatch, batch, enableJsonExceptions: enableJsonExceptions);
		}
		
		public override object ChangeCurrentGroup(int groupNum, bool enableJsonExceptions = false) {			
			return GetSafeAsyncResult<int, Group>(apexZInstrument.ChangeCurrentGroup, groupNum, enableJsonExceptions: enableJsonExceptions);
		}

		public override object ChangeCurrentPreset(int presetNum, bool enableJsonExceptions = false) {
			return GetSafeAsyncResult<int, Preset>(apexZInstrument.ChangeCurrentPreset, presetNum, enableJsonExceptions: enableJsonExceptions);
		}
		
		
		public override object GetRecipe(int recNum, bool includeDefault, bool defaultRecipe, bool enableJsonExceptions = false) {

			Task task = Task.Run(
				async () => await apexZInstrument.GetRecipe(
					recNum: recNum, 
					includeDefault: includeDefault, 
					defaultRecipe: defaultRecipe, 
					enableJsonExceptions: enableJsonExceptions).ConfigureAwait(false));

			task.Wait();
			Recipe data = ((dynamic) task).Result;
		
			if (data == null) {
				throw new System.TimeoutException("There was a problem talking to the instrument.");
			}
			
			return data; 
			
		}

		public override object GetLocation(int locationNumber, bool enableJsonExceptions = false) {
			return GetSafeAsyncResult<int, Location>(apexZInstrument.GetLocation, locationNumber, enableJsonExceptions: enableJsonExceptions);
		}
		
		public override object GetLocations(bool enableJsonExceptions = false) {
			return GetSafeAsyncResult<IList<Location>>(apexZInstrument.GetLocations, enableJsonExceptions: enableJsonExceptions);
		}
		
		public override object GetGroup(int groupNum, bool includeDefault, bool includeTemplate, bool enableJsonExceptions = false) {

			Task task = Task.Run(
				async () => await apexZInstrument.GetGroup(
					groupNum: groupNum, 
					includeDefault: includeDefault, 
					includeTemplate: includeTemplate, 
					enableJsonExceptions: enableJsonExceptions).ConfigureAwait(false));

			task.Wait();
			Group data = ((dynamic) task).Result;
			if (data == null) {
				throw new System.TimeoutException("There was a problem talking to the instrument.");
			}
			
			return data; 
			
		}

		/// <summary>
		/// recipe is cast to dynamic, so the UpdateRecipe overload is picked at run time from the
		/// object's actual type; a type with no matching overload fails inside the task and
		/// surfaces from Wait.
		/// </summary>
		public override object UpdateRecipe(object recipe, bool enableJsonExceptions = false) {

			Task task = Task.Run(
				async () => await apexZInstrument.UpdateRecipe((dynamic) recipe, enableJsonExceptions: enableJsonExceptions).ConfigureAwait(false));

			task.Wait();
			// The result is kept as object, so any non-null reply is returned as it is.
			object data = ((dynamic) task).Result;

			if (data == null) {
				throw new System.TimeoutException("There was a problem talking to the instrument.");
			}
	
			return data; 
		}
		
		public override object UpdatePreset(object preset, bool enableJsonExceptions = false) {
		
			Task task = Task.Run(
				async () => await apexZInstrument.UpdatePreset((dynamic) preset, enableJsonExceptions: enableJsonExceptions).ConfigureAwait(false));

			task.Wait();
			object data = ((dynamic) task).Result;
		
			if (data == null) {
                throw new System.TimeoutException("There was a problem talking to the instrument.");
			}
			
			return data; 
			
		}
        
        public override object UpdateCurrentSettings(object settings, bool enableJsonExceptions = false) {
              
			Task task = Task.Run(
				async () => await apexZInstrument.UpdateCurrentSettings((dynamic) settings, enableJsonExceptions: enableJsonExceptions).ConfigureAwait(false));

			task.Wait();
			object data = ((dynamic) task).Result;
		
			if (data == null) {
                throw new System.TimeoutException("There was a problem talking to the instrument.");
			}
			
			return data; 
			
		}
        
		public override void Start(bool enableJsonExceptions = false) {
			// The nullable bool the instrument returns is discarded, so Start reports nothing
			// beyond what GetSafeAsyncResult itself throws.
			GetSafeAsyncResult<int?, bool?>(apexZInstrument.Start, LowDelayTimeout, enableJsonExceptions: enableJsonExceptions);
		}
		
		public override void Stop(bool enableJsonExceptions = false) {
			// Same call shape as Start; the result is discarded.
			GetSafeAsyncResult<int?, bool?>(apexZInstrument.Stop, LowDelayTimeout, enableJsonExceptions: enableJsonExceptions);
		}

		public override AutoDiscoverResponse GetAutoDiscoverResponse(bool enableJsonExceptions = false) {
			// Reads the instrument's InstrumentInfo property directly instead of making an async
			// request; enableJsonExceptions is ignored.
			return apexZInstrument.InstrumentInfo;
		}

		public override object GetCalibration(bool enableJsonExceptions = false) {
			return GetSafeAsyncResult<Calibration>(apexZInstrument.GetCalibration, enableJsonExceptions: enableJsonExceptions);
		}

		public override object GetStatus(bool enableJsonExceptions = false) {
			// Status is requested with LowDelayTimeout rather than the default used by
			// GetCurrentSettings and GetCalibration.
			return GetSafeAsyncResult<Status>(apexZInstrument.GetStatus, timeout: LowDelayTimeout, enableJsonExceptions: enableJsonExceptions);
		}

		public override void UpdateClock(DateTime dateTime, bool enableJsonExceptions = false) {
			// Arguments are given by position here: the value to send, then the timeout, then the
			// JSON exception flag.
			GetSafeAsyncResult<DateTime, bool?>(apexZInstrument.UpdateClock, dateTime, LowDelayTimeout, enableJsonExceptions);
		}

		public override void SetRemoteControl(bool value, bool enableJsonExceptions = false) {
			// The remote-control flag is sent with LowDelayTimeout and the returned bool? is
			// discarded.
			GetSafeAsyncResult<bool, bool?>(apexZInstrument.SetRemoteControl, value, LowDelayTimeout, enableJsonExceptions);
		}
	}
}
