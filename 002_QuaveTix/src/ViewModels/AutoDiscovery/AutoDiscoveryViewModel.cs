using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Threading;
using ApexZDriver.Communication.AutoDiscovery;
using ApexZDriver.Communication.Concretes;

namespace QuaveTix.ViewModels.AutoDiscovery
{
    /// <summary>
    /// Keeps the list of instruments found on the network, asking again every few seconds while
    /// started. The list is changed on the dispatcher's thread only, so a grid can show it.
    /// </summary>
    public class AutoDiscoveryViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// How long one discovery pass waits for answers, in milliseconds.
        /// </summary>
        private const int AnswerTimeout = 2000;

        private readonly Dispatcher dispatcher;
        private readonly int scanIntervalSeconds;
        private CancellationTokenSource scanning;
        private bool canUserSearch;
        private bool includeAllApex = true;
        private bool includeUsb;

        public AutoDiscoveryViewModel(Dispatcher dispatcher, int scanIntervalSeconds)
        {
            this.dispatcher = dispatcher;
            this.scanIntervalSeconds = scanIntervalSeconds;
        }

        public ObservableCollection<AutoDiscoverResponse> Devices { get; } = new ObservableCollection<AutoDiscoverResponse>();

        public bool CanUserSearch
        {
            get => this.canUserSearch;
            set { this.canUserSearch = value; this.OnPropertyChanged(nameof(this.CanUserSearch)); }
        }

        /// <summary>
        /// False lists only instruments reached through their JSON port (Port set).
        /// </summary>
        public bool IncludeAllApex
        {
            get => this.includeAllApex;
            set { this.includeAllApex = value; this.OnPropertyChanged(nameof(this.IncludeAllApex)); }
        }

        /// <summary>
        /// Instruments on USB are found by the same discovery here; no USB transport is known to
        /// this build, so the flag only records the choice.
        /// </summary>
        public bool IncludeUSB
        {
            get => this.includeUsb;
            set { this.includeUsb = value; this.OnPropertyChanged(nameof(this.IncludeUSB)); }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public void Start()
        {
            if (this.scanning != null)
                return;
            var cancel = this.scanning = new CancellationTokenSource();
            Task.Run(async () =>
            {
                while (!cancel.IsCancellationRequested)
                {
                    await this.Scan().ConfigureAwait(false);
                    try
                    {
                        await Task.Delay(TimeSpan.FromSeconds(this.scanIntervalSeconds), cancel.Token).ConfigureAwait(false);
                    }
                    catch (TaskCanceledException)
                    {
                        return;
                    }
                }
            });
        }

        public void Stop()
        {
            this.scanning?.Cancel();
            this.scanning = null;
        }

        /// <summary>
        /// One pass at once, without waiting for the next scheduled one.
        /// </summary>
        public void ManualUsbScan()
        {
            Task.Run(this.Scan);
        }

        public void RemoveApexResponseFromList(string connectionName)
        {
            this.dispatcher.Invoke(() =>
            {
                foreach (var device in this.Devices.Where(d => d.ConnectionName == connectionName).ToList())
                    this.Devices.Remove(device);
            });
        }

        /// <summary>
        /// Adds new instruments and refreshes known ones (same address and port) in place, so a
        /// selected row stays selected. Instruments that stop answering stay listed until removed.
        /// </summary>
        private async Task Scan()
        {
            IList<AutoDiscoverResponse> found;
            try
            {
                found = await ApexAutoDiscovery.Discover(AnswerTimeout).ConfigureAwait(false);
            }
            catch (Exception)
            {
                return;
            }

            await this.dispatcher.InvokeAsync(() =>
            {
                foreach (var response in found.Where(r => this.IncludeAllApex || r.Port != null))
                {
                    var known = this.Devices.FirstOrDefault(d => d.DeviceIp == response.DeviceIp && d.Port == response.Port);
                    if (known == null)
                        this.Devices.Add(response);
                    else
                        known.Copy(response);
                }
            });
        }

        protected void OnPropertyChanged(string propertyName)
        {
            this.PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
