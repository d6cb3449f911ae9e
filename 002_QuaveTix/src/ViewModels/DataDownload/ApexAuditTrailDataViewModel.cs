using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Threading.Tasks;
using ApexZDriver.Communication.Concretes;
using QuaveTix.Helpers;

namespace QuaveTix.ViewModels.DataDownload
{
    /// <summary>
    /// Reads the audit trail of a first-generation (1.x) instrument for preview and the PDF report.
    /// </summary>
    public class ApexAuditTrailDataViewModel : INotifyPropertyChanged
    {
        private readonly ApexZDriver.v101.ApexZInstrument instrument;
        private ObservableCollection<AuditTrailEntry> auditLogs = new ObservableCollection<AuditTrailEntry>();

        public ApexAuditTrailDataViewModel(ApexZDriver.v101.ApexZInstrument instrument, AutoDiscoverResponse apex)
        {
            this.instrument = instrument;
            this.Apex = apex;
        }

        public AutoDiscoverResponse Apex { get; }

        public ObservableCollection<AuditTrailEntry> AuditLogs
        {
            get => this.auditLogs;
            private set
            {
                this.auditLogs = value;
                this.OnPropertyChanged(EventArgsCache.AuditLogs);
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public void Close()
        {
            this.instrument.Close(true);
        }

        /// <summary>
        /// Reads the whole trail in the instrument's order; a refused or unanswered request throws.
        /// </summary>
        public async Task<bool> LoadData(DateTime? startDateTime = null, DateTime? endDateTime = null)
        {
            var entries = await this.instrument.GetAuditTrail(startDateTime, endDateTime, 0, true).ConfigureAwait(true);
            this.AuditLogs = new ObservableCollection<AuditTrailEntry>((entries ?? Enumerable.Empty<ApexZDriver.v101.Concretes.AuditTrail>())
                .Select(e => new AuditTrailEntry { Timestamp = e.timestamp, User = e.user, Action = e.action, Description = e.description }));
            return true;
        }

        protected void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
        {
            this.PropertyChanged?.Invoke(this, eventArgs);
        }
    }

    /// <summary>
    /// One audit trail line as the grid and the report show it.
    /// </summary>
    public class AuditTrailEntry
    {
        public DateTime Timestamp { get; set; }
        public string User { get; set; }
        public string Action { get; set; }
        public string Description { get; set; }
    }
}
