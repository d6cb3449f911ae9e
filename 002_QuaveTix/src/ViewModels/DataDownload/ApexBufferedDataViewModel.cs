/*
 * Drives a buffered-data download through four delegates chosen at construction, so the same
 * paging, progress and packaging logic serves the 1.x driver here and the 2.x drivers of the
 * derived class. The usual order is LoadLocationStats to fill LocationDataStats, then a selection
 * written to SelectedLocationDataStats, then LoadData. LoadData counts the samples, pages through
 * them, fills DataRecords, builds BulkPackage and by default closes the instrument. SaveToDatabase
 * then hands BulkPackage to the OnSaveData callback the owner sets, and returns false before any
 * successful LoadData.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Threading.Tasks;
using ApexZDriver.Communication.AutoDiscovery;
using ApexZDriver.Communication.Concretes;
using ApexZDriver.Instrument;
using ApexZDriver.v200.Concretes;
using ApexZDriver.v200.Concretes.DataDownload;
using Newtonsoft.Json.Linq;
using QuaveTix.Helpers;

namespace QuaveTix.ViewModels.DataDownload
{
    /// <summary>
    /// Downloads the buffered samples of a first-generation (1.x) instrument. Its records are
    /// handed on in the second-generation form that storage takes (the same fields, no room).
    /// </summary>
    public class ApexBufferedDataViewModel : IBufferData, INotifyPropertyChanged
    {
        /// <summary>
        /// Samples read per request.
        /// </summary>
        public const int PageSize = 200;

        private readonly ApexZInstrumentBase instrument;
        private readonly AutoDiscoverResponse apex;
        /// <summary>
        /// These four calls are the only version-specific part; sample, count, calibration and
        /// status reads go through them, while Close, the location stats and the firmware read use
        /// the instrument field directly.
        /// </summary>
        private readonly Func<Task<Calibration>> getCalibration;
        private readonly Func<Task<Status>> getStatus;
        private readonly Func<int, DateTime?, DateTime?, List<int>, Task<IList<SimplifiedSample>>> getSamples;
        private readonly Func<DateTime?, DateTime?, List<int>, Task<int?>> getSampleCount;

        private BulkDataRecords bulkPackage;
        private int dataDownloadProgress;
        private bool includeDisableChannels;
        private bool isDownloading;
        private bool isDownloadingLocations;
        private IList<LocationDataStats> locationDataStats;
        private IList<LocationDataStats> selectedLocationDataStats;

        /// <summary>
        /// Each 1.x result goes through Convert; a null page of samples stays null through ?.,
        /// which LoadData treats as the end of the data.
        /// </summary>
        public ApexBufferedDataViewModel(ApexZDriver.v101.ApexZInstrument instrument, AutoDiscoverResponse apex)
            : this(instrument, apex,
                async () => Convert<Calibration>(await instrument.GetCalibration().ConfigureAwait(false)),
                async () => Convert<Status>(await instrument.GetStatus().ConfigureAwait(false)),
                async (page, start, end, locations) => (await instrument.GetHistoricSamples(page, PageSize, start, end, locations).ConfigureAwait(false))?
                    .Select(Convert<SimplifiedSample>).ToList(),
                (start, end, locations) => instrument.GetHistoricSamplesCount(start, end, locations))
        {
        }

        /// <summary>
        /// Stores the delegates without checking them: a null one only fails, with a
        /// NullReferenceException, when the method that calls it runs.
        /// </summary>
        protected ApexBufferedDataViewModel(ApexZInstrumentBase instrument, AutoDiscoverResponse apex,
            Func<Task<Calibration>> getCalibration, Func<Task<Status>> getStatus,
            Func<int, DateTime?, DateTime?, List<int>, Task<IList<SimplifiedSample>>> getSamples,
            Func<DateTime?, DateTime?, List<int>, Task<int?>> getSampleCount)
        {
            this.instrument = instrument;
            this.apex = apex;
            this.getCalibration = getCalibration;
            this.getStatus = getStatus;
            this.getSamples = getSamples;
            this.getSampleCount = getSampleCount;
        }

        /// <summary>
        /// Exposes the discovery response, not the connected driver object kept in the instrument
        /// field.
        /// </summary>
        public ILorledorInstrument Instrument => this.apex;

        public BulkDataRecords BulkPackage
        {
            get => this.bulkPackage;
            private set
            {
                this.bulkPackage = value;
                // Unlike the other properties, this builds new event arguments and raises on every
                // assignment, even of the same package.
                this.OnPropertyChanged(new PropertyChangedEventArgs(nameof(this.BulkPackage)));
            }
        }

        /// <summary>
        /// Percent of the expected samples read so far.
        /// </summary>
        public int DataDownloadProgress
        {
            get => this.dataDownloadProgress;
            set
            {
                // Equal values raise nothing, which keeps the per-page updates in LoadData from
                // notifying when the percent has not moved.
                if (this.dataDownloadProgress == value) return;
                this.dataDownloadProgress = value;
                this.OnPropertyChanged(EventArgsCache.DataDownloadProgress);
            }
        }

        public RangeEnabledObservableCollection<SimplifiedSample> DataRecords { get; } = new RangeEnabledObservableCollection<SimplifiedSample>();

        public bool IncludeDisableChannels
        {
            get => this.includeDisableChannels;
            set
            {
                if (this.includeDisableChannels == value) return;
                this.includeDisableChannels = value;
                // Copies the choice into an already built package so a later save uses it; before
                // LoadData there is no package, and LoadData copies the flag when it builds one.
                if (this.BulkPackage != null) this.BulkPackage.IncludeDisableChannels = value;
                this.OnPropertyChanged(EventArgsCache.IncludeDisableChannels);
            }
        }

        public bool IsDownloading
        {
            get => this.isDownloading;
            set
            {
                if (this.isDownloading == value) return;
                this.isDownloading = value;
                this.OnPropertyChanged(EventArgsCache.IsDownloading);
            }
        }

        public bool IsDownloadingLocations
        {
            get => this.isDownloadingLocations;
            set
            {
                if (this.isDownloadingLocations == value) return;
                this.isDownloadingLocations = value;
                this.OnPropertyChanged(EventArgsCache.IsDownloadingLocations);
            }
        }

        public IList<LocationDataStats> LocationDataStats
        {
            get => this.locationDataStats;
            private set
            {
                this.locationDataStats = value;
                this.OnPropertyChanged(EventArgsCache.LocationDataStats);
            }
        }

        /// <summary>
        /// Left null, SaveToDatabase returns false without saving.
        /// </summary>
        public Func<BulkDataRecords, Task<bool>> OnSaveData { get; set; }

        /// <summary>
        /// The locations to download; none (or null) downloads every location.
        /// </summary>
        public IList<LocationDataStats> SelectedLocationDataStats
        {
            get => this.selectedLocationDataStats;
            set
            {
                this.selectedLocationDataStats = value;
                this.OnPropertyChanged(EventArgsCache.SelectedLocationDataStats);
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public void Close()
        {
            this.instrument.Close(true);
        }

        public Task<Calibration> GetCalibration() => this.getCalibration();

        /// <summary>
        /// A null calibration gives null channel info instead of an exception.
        /// </summary>
        public async Task<CalibrationChannelParam> GetChannelInfo() => (await this.GetCalibration().ConfigureAwait(true))?.ChannelParam;

        public Task<Status> GetStatus() => this.getStatus();

        /// <summary>
        /// Reads the samples page by page into DataRecords (replacing what an earlier call read) and
        /// packs them with the calibration and firmware for saving.
        /// </summary>
        public async Task<bool> LoadData(DateTime? startDateTime = null, DateTime? endDateTime = null, bool closeInstrument = true)
        {
            this.IsDownloading = true;
            try
            {
                // Entries without a location are skipped and repeated location numbers are kept
                // once.
                var locations = this.SelectedLocationDataStats?.Where(s => s.location != null)
                    .Select(s => s.location.locationNumber).Distinct().ToList();
                // An empty filter becomes null, the form the count and sample calls take for all
                // locations; for example, a selection holding only entries with no location
                // downloads every location rather than none.
                if (locations != null && locations.Count == 0) locations = null;

                this.DataDownloadProgress = 0;
                // A null count is taken as 0, so no page is requested and an empty package is
                // built.
                var expected = await this.getSampleCount(startDateTime, endDateTime, locations).ConfigureAwait(true) ?? 0;
                var records = new List<SimplifiedSample>();
                // Pages start at 1. With 450 samples expected and 200 per page, pages 1 to 3 bring
                // the total to 200, 400 and 450, so progress reads 44, 88 and 100 under integer
                // division; expected is at least 1 whenever the division runs, and Math.Min caps
                // progress if more samples arrive than were counted.
                for (var page = 1; records.Count < expected; page++)
                {
                    var samples = await this.getSamples(page, startDateTime, endDateTime, locations).ConfigureAwait(true);
                    // A null or empty page ends the loop early, leaving fewer records than the
                    // count promised.
                    if (samples == null || samples.Count == 0) break;
                    records.AddRange(samples);
                    this.DataDownloadProgress = Math.Min(100, records.Count * 100 / expected);
                }

                // Clearing first makes each call replace, not extend, what an earlier call showed.
                this.DataRecords.Clear();
                this.DataRecords.InsertRange(records);
                // The package holds the same list object the loop built, and the calibration is
                // read again after the samples.
                this.BulkPackage = new BulkDataRecords
                {
                    DataRecords = records,
                    Calibration = await this.GetCalibration().ConfigureAwait(true),
                    // The firmware the connected instrument reports, not the one discovery saw.
                    Firmware = this.instrument.InstrumentInfo?.Firmware?.Mean,
                    IncludeDisableChannels = this.IncludeDisableChannels,
                };
                // Set to 100 also when the loop ended early or nothing was expected.
                this.DataDownloadProgress = 100;
            }
            finally
            {
                // Runs on success and on failure; an exception still leaves this method before the
                // close below, so the instrument then stays open.
                this.IsDownloading = false;
            }

            if (closeInstrument)
                this.Close();
            return true;
        }

        public async Task<bool> LoadLocationStats(DateTime? startDateTime = null, DateTime? endDateTime = null)
        {
            this.IsDownloadingLocations = true;
            try
            {
                // A null answer is stored as it is and reported as false.
                this.LocationDataStats = await this.instrument.GetLocationDataStats(startDateTime, endDateTime).ConfigureAwait(true);
                return this.LocationDataStats != null;
            }
            finally
            {
                this.IsDownloadingLocations = false;
            }
        }

        /// <summary>
        /// False when nothing was downloaded or no one takes the records.
        /// </summary>
        public async Task<bool> SaveToDatabase()
        {
            if (this.BulkPackage == null || this.OnSaveData == null)
                return false;
            return await this.OnSaveData(this.BulkPackage).ConfigureAwait(true);
        }

        protected void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
        {
            this.PropertyChanged?.Invoke(this, eventArgs);
        }

        /// <summary>
        /// First-generation records carry the same field names as the second's.
        /// </summary>
        private static T Convert<T>(object record) where T : class
        {
            // Goes through Json.NET: properties are matched by name, source values the target has
            // no property for are dropped, and target properties with no source value keep their
            // defaults.
            return record == null ? null : JObject.FromObject(record).ToObject<T>();
        }
    }
}
