/*
 * Describes a source of buffered instrument data. The Get methods query calibration, channel
 * information and status. LoadData and LoadLocationStats accept an optional start and end time,
 * and SaveToDatabase persists the results. Progress and downloading flags are settable alongside
 * the loaded records and location statistics.
 */
using ApexZDriver.Communication.AutoDiscovery;
using ApexZDriver.v200.Concretes;
using ApexZDriver.v200.Concretes.DataDownload;
using QuaveTix.Helpers;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace QuaveTix.ViewModels.DataDownload
{
	public interface IBufferData
	{
		ILorledorInstrument                                     Instrument               { get; }
		BulkDataRecords                                    BulkPackage              { get; }
		int                                                DataDownloadProgress     { get; set; }
		RangeEnabledObservableCollection<SimplifiedSample> DataRecords              { get; }
		bool                                               IncludeDisableChannels   { get; set; }
		bool                                               IsDownloading            { get; set; }
		bool                                               IsDownloadingLocations   { get; set; }
		IList<LocationDataStats>                           LocationDataStats        { get; }
	    /// <summary>
	    /// The delegate receives the BulkDataRecords and returns a Task&lt;bool&gt;, so the handler
	    /// can report whether the save succeeded.
	    /// </summary>
	    Func<BulkDataRecords, Task<bool>>                  OnSaveData               { get; set; }
		/// <summary>
		/// This property is settable, while LocationDataStats is read-only.
		/// </summary>
		IList<LocationDataStats>                           SelectedLocationDataStats { get; set; }

		void Close();

		Task<Calibration>            GetCalibration();
		Task<CalibrationChannelParam> GetChannelInfo();
		Task<Status>                 GetStatus();
		/// <summary>
		/// Both time bounds default to null, and closeInstrument defaults to true, so a caller that
		/// wants other behaviour must pass false explicitly.
		/// </summary>
		Task<bool>                   LoadData(
			  DateTime? startDateTime = null, DateTime? endDateTime  = null,
			  bool      closeInstrument  = true);
		Task<bool> LoadLocationStats(DateTime? startDateTime = null, DateTime? endDateTime = null);
		Task<bool> SaveToDatabase();
	}
}
