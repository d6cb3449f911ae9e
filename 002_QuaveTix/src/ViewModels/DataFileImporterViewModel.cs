/*
 * Reads an instrument data file from a stream, choosing one of three parsers by the data source.
 * It exposes the file's header, samples and audit trails, plus live record counts for binding.
 * Init must run first: it creates the parser and awaits ParseFile, whose progress reports flow
 * through NewRecord into the count and identity properties. Each of those properties raises
 * PropertyChanged only when its value changes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Threading.Tasks;
using ApexZDriver.v200.Concretes;
using ApexZDriver.v200.CsvFileFormat;
using ApexZDriver.v200.LSDxFileFormat;

namespace QuaveTix.ViewModels
{
    public class DataFileImporterViewModel : INotifyPropertyChanged
    {
        public InstrumentDataSource DataSource { get; }
        /// <summary>
        /// Changing BadRecords or GoodRecords also announces TotalRecords, which is their sum and
        /// has no setter of its own: 10 good and 2 bad records show 12.
        /// </summary>
        public int BadRecords
        {
            get => this.badRecords;
            set
            {
                if (this.badRecords == value) return;
                this.badRecords = value;
                this.OnPropertyChanged(new PropertyChangedEventArgs(nameof(this.TotalRecords)));
                this.OnPropertyChanged(new PropertyChangedEventArgs(nameof(this.BadRecords)));
            }
        }
        /// <summary>
        /// These read through the parsed file, so they can only be used after Init has assigned it;
        /// before that, file is null.
        /// </summary>
        public Calibration Calibration => this.file.FileHeader.Calibration;
        public IList<SimplifiedSample> DataRecords => this.file.Samples;
        public IList<AuditTrail> AuditTrails => this.file.AuditTrails;
        public int ExpectedRecords
        {
            get => this.expectedRecords;
            set
            {
                if (this.expectedRecords == value) return;
                this.expectedRecords = value;
                this.OnPropertyChanged(new PropertyChangedEventArgs(nameof(this.ExpectedRecords)));
            }
        }
        public string Firmware => this.file.FileHeader.Firmware;
        public int GoodRecords
        {
            get => this.goodRecords;
            set
            {
                if (this.goodRecords == value) return;
                this.goodRecords = value;
                this.OnPropertyChanged(new PropertyChangedEventArgs(nameof(this.TotalRecords)));
                this.OnPropertyChanged(new PropertyChangedEventArgs(nameof(this.GoodRecords)));
            }
        }
        public string ModelName
        {
            get => this.modelName;
            set
            {
                if (string.Equals(this.modelName, value, System.StringComparison.Ordinal)) return;
                this.modelName = value;
                this.OnPropertyChanged(new PropertyChangedEventArgs(nameof(this.ModelName)));
            }
        }
        public string SerialNumber
        {
            get => this.serialNumber;
            set
            {
                if (string.Equals(this.serialNumber, value, System.StringComparison.Ordinal)) return;
                this.serialNumber = value;
                this.OnPropertyChanged(new PropertyChangedEventArgs(nameof(this.SerialNumber)));
            }
        }
        public int TotalRecords => this.GoodRecords + this.BadRecords;

        /// <summary>
        /// The reader handed in by the caller; the binary format uses only its underlying
        /// BaseStream.
        /// </summary>
        private readonly StreamReader dataStream;
        private IDataFile file;
        
        private int badRecords;
        private int expectedRecords;
        private int goodRecords;
        private string modelName;
        private string serialNumber;

        /// <summary>
        /// Defaults to LSDFile; nothing is read until Init runs.
        /// </summary>
        public DataFileImporterViewModel(StreamReader dataStream, InstrumentDataSource dataSource = InstrumentDataSource.LSDFile)
        {
            this.dataStream = dataStream;
            this.DataSource = dataSource;
        }

        public async Task<bool> Init()
        {
            try
            {
                // The CsvFile and LSDFile sources get the StreamReader itself, while LSDXBinFile
                // passes the reader's underlying BaseStream to its parser.
                switch (this.DataSource)
                {
                    case InstrumentDataSource.LSDFile:
                        this.file = new LSDxFile(this.dataStream);
                        break;
                    case InstrumentDataSource.CsvFile:
                        this.file = new CsvFile(this.dataStream);
                        break;
                    case InstrumentDataSource.LSDXBinFile:
                        this.file = new LSDFile(this.dataStream.BaseStream);
                        break;
                    default:
                        // An unsupported source throws here, and the catch below turns that into
                        // false, like any parsing failure.
                        throw new InvalidDataException($"Importing from a \"{this.DataSource.ToString()}\" source is not supported.");
                }

                // Progress<T> posts each report to the synchronization context current when it is
                // created, so when Init is called on the UI thread, NewRecord and its
                // notifications run there.
                var progress = new Progress<ProgressReport>();
                progress.ProgressChanged += (sender, update) => this.NewRecord(update);
                // The result is whatever ParseFile reports, and progress updates keep arriving
                // during the await.
                return await this.file.ParseFile(progress);
            }
            catch (System.Exception)
            {
                return false;
            }

        }

        /// <summary>
        /// Copies every field of a report; each setter ignores unchanged values, so only fields
        /// that moved raise PropertyChanged.
        /// </summary>
        private void NewRecord(ProgressReport update)
        {
            this.ModelName = update.ModelName;
            this.SerialNumber = update.SerialNumber;
            this.ExpectedRecords = update.ExpectedRecords;
            // Bad is set before good, so TotalRecords can be announced twice for one report, once
            // after each count changes.
            this.BadRecords = update.FailedRecords;
            this.GoodRecords = update.GoodRecords;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
        {
            this.PropertyChanged?.Invoke(this, eventArgs);
        }
    }
}
