// Stands in for the ApexZ driver library: what an instrument says about itself when discovered or
// connected to.
using System.ComponentModel;

namespace ApexZDriver.Communication.Concretes
{
    public class AutoDiscoverResponse : ApexZDriver.Communication.AutoDiscovery.ILorledorInstrument
    {
        public string DeviceIp { get; set; }

        /// <summary>
        /// The websocket port; null for an instrument reached over Modbus only.
        /// </summary>
        public string Port { get; set; }

        public string Name { get; set; }
        public string ConnectionName { get; set; }
        public string ModelName { get; set; }
        public string SerialNumber { get; set; }
        public bool DataBufferDownload { get; set; }
        public AutoDiscoveryFirmware Firmware { get; set; }
        public AutoDiscoveryStatus CurrentStatus { get; set; }

        /// <summary>
        /// The user logged in to the instrument from this program; never sent by the instrument.
        /// </summary>
        public string LoggedInUser { get; set; }

        /// <summary>
        /// Takes over what the instrument reports; the address, port and logged-in user stay.
        /// </summary>
        public void Copy(AutoDiscoverResponse other)
        {
            if (other == null)
                return;
            Name = other.Name;
            ConnectionName = other.ConnectionName;
            ModelName = other.ModelName;
            SerialNumber = other.SerialNumber;
            DataBufferDownload = other.DataBufferDownload;
            Firmware = other.Firmware;
            if (CurrentStatus == null)
                CurrentStatus = other.CurrentStatus;
            else if (other.CurrentStatus != null)
            {
                CurrentStatus.RunningStatus = other.CurrentStatus.RunningStatus;
                CurrentStatus.UsersEnabled = other.CurrentStatus.UsersEnabled;
            }
        }
    }

    public class AutoDiscoveryFirmware
    {
        /// <summary>
        /// The main firmware version, "1.01.010" style.
        /// </summary>
        public string Mean { get; set; }
        public string Sib { get; set; }
        public string Power { get; set; }
    }

    public class AutoDiscoveryStatus : INotifyPropertyChanged
    {
        private string runningStatus;
        private bool? usersEnabled;

        public event PropertyChangedEventHandler PropertyChanged;

        public string RunningStatus
        {
            get { return runningStatus; }
            set
            {
                if (runningStatus == value) return;
                runningStatus = value;
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(RunningStatus)));
            }
        }

        public bool? UsersEnabled
        {
            get { return usersEnabled; }
            set
            {
                if (usersEnabled == value) return;
                usersEnabled = value;
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(UsersEnabled)));
            }
        }
    }
}
