/*
 * Window that hosts the discovery list. When the user confirms, it turns each selected discovery
 * response into a flat connection record and closes. Callers read SelectedInstruments after
 * closing; it stays null if the window closes any other way. DisableUserEnabledInstruments is a
 * dependency property so XAML can bind it, and its CLR setter also raises PropertyChanged.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using ApexZDriver.Communication.Concretes;

namespace QuaveTix.Views.AutoDiscovery
{
    /// <summary>
    /// Interaction logic for ApexAutoDiscoverSelectionWindow.xaml
    /// </summary>
    public partial class ApexAutoDiscoverSelectionWindow : INotifyPropertyChanged
    {
        #region Class Fields
        /// <summary>
        /// Defaults to false.
        /// </summary>
        public static readonly DependencyProperty DisableUserEnabledInstrumentsProperty =
            DependencyProperty.Register(
                nameof(DisableUserEnabledInstruments), 
                typeof(bool),
                typeof(ApexAutoDiscoverSelectionWindow), new PropertyMetadata(false));

        #endregion
        #region Class Constructors

        public ApexAutoDiscoverSelectionWindow()
        {
            InitializeComponent();
        }

        #endregion
        #region Class Methods

        private void OnSelect(object sender, RoutedEventArgs e)
        {
            // ToList materializes the projection now, so later changes to the list's selection do
            // not alter the result.
            SelectedInstruments = ApexAutoDiscoveryList.SelectedInstruments.Select(x => new LorledorApex(x)).ToList();
            Close();
        }
        #endregion

        #region Class Events

        public event PropertyChangedEventHandler PropertyChanged;
        #endregion
        #region Class Properties

        private List<LorledorApex> selectedInstruments;

        public bool DisableUserEnabledInstruments
        {
            get => (bool)GetValue(DisableUserEnabledInstrumentsProperty);
            set
            {
                // Skips SetValue and the notification when unchanged; bindings write through
                // SetValue directly and bypass this setter, so they raise no PropertyChanged.
                if (DisableUserEnabledInstruments == value) return;
                SetValue(DisableUserEnabledInstrumentsProperty, value);
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(DisableUserEnabledInstruments)));
            }
        }

        public List<LorledorApex> SelectedInstruments
        {
            get => selectedInstruments;

            set
            {
                // List<T> uses reference equality, so a new list with identical contents still
                // notifies.
                if (Equals(selectedInstruments, value)) return;
                selectedInstruments = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(SelectedInstruments)));
            }
        }
        #endregion
        #region Class Methods

        protected void OnPropertyChanged(PropertyChangedEventArgs eventArgs) => PropertyChanged?.Invoke(this, eventArgs);
        #endregion
        /// <summary>
        /// Copies IP, port, a protocol label and the buffer-download flag out of a discovery
        /// response into public fields.
        /// </summary>
        public class LorledorApex
        {
            #region Class Constructors

            public LorledorApex(AutoDiscoverResponse autoDiscoverResponse)
            {
                IpAddress = autoDiscoverResponse.DeviceIp;
                IpPort = autoDiscoverResponse.Port;
                // A null port is labelled Modbus; any non-null port, even an empty one, gives
                // JSON.
                ApexType = autoDiscoverResponse.Port == null ? "Modbus" : "JSON";
                EnableBufferDownload = autoDiscoverResponse.DataBufferDownload;
            }
            #endregion

            #region Class Fields

            public string IpAddress;
            public string IpPort;
            public string ApexType;
            public bool EnableBufferDownload;
            #endregion
        }

    }
}
