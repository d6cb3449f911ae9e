/*
 * Hosts an instrument list and a config-file list and turns their selections into button states
 * and actions. The multi-selection kept in selectedInstruments enables the download button, while
 * the single grid selection in SelectedInstrument plus a selected file reveals the upload button.
 * Opening an instrument and uploading a file both first pass CheckIfInstrumentIsConfigurable,
 * which connects and requires an idle status, supported firmware and, when users are enabled, a
 * login. Editing itself is left to the host through the EditInstrument and EditConfig events.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using ApexZDriver.Communication.Concretes;
using QuaveTix.Helpers;
using QuaveTix.ViewModels.ConfigFiles;
using QuaveTix.Views.ApexUploadConfig;
using QuaveTix.Views.AutoDiscovery;
using QuaveTix.Views.Authentication;
using ApexZDriver.Instrument.JsonInterfaces;
using Telerik.Windows.Controls;

namespace QuaveTix.Views.ApexConfigManager
{
    public partial class ConfigManagerHomePageControl : INotifyPropertyChanged
    {
        /// <summary>
        /// Same scheme as the audit-trail check: dots are stripped, so "1.01.010" gives 101010, and
        /// the accepted range is [101010, 200000).
        /// </summary>
        private const int MIN_MEAN_FIRMWARE = 101010;
        private const int UNSUPPORTED_MEAN_FIRMWARE = 200000;

        /// <summary>
        /// Raised for the host: EditConfig when the file list reports a chosen file, EditInstrument
        /// only after an instrument passes CheckIfInstrumentIsConfigurable.
        /// </summary>
        public event EventHandler<ApexZConfigFileViewModel> EditConfig;
        public event EventHandler<AutoDiscoverResponse> EditInstrument;
        public event PropertyChangedEventHandler PropertyChanged;

        private bool canConfigure;
        /// <summary>
        /// True only when the first selected instrument reports a running status of IDLE in any
        /// letter case; recomputed on grid selection and whenever the selected instrument's status
        /// raises a RunningStatus change.
        /// </summary>
        public bool CanConfigure
        {
            get { return canConfigure; }
            set
            {
                if (canConfigure == value) return;
                canConfigure = value;
                OnPropertyChanged();
            }
        }

        private bool apexZResponseSelected;
        private bool configFileSelected;
        private bool enableConfigUpload;
        private ApexZConfigFileViewModel selectedConfigFile;
        private AutoDiscoverResponse selectedDiscoveryResponse;
        /// <summary>
        /// The getter here still returns the old value, so the status-change handler moves from the
        /// previous instrument's CurrentStatus to the new one; without the removal, a deselected
        /// instrument would keep updating CanConfigure.
        /// </summary>
        public AutoDiscoverResponse SelectedInstrument
        {
            get { return selectedDiscoveryResponse; }
            set
            {
                if (Equals(selectedDiscoveryResponse, value)) return;
                if (SelectedInstrument?.CurrentStatus is INotifyPropertyChanged notifyObj)
                    notifyObj.PropertyChanged -= ConfigManagerHomePageControl_PropertyChanged;
                if (value?.CurrentStatus is INotifyPropertyChanged valNotifyObj)
                    valNotifyObj.PropertyChanged += ConfigManagerHomePageControl_PropertyChanged;
                selectedDiscoveryResponse = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Mirrors the list's multi-selection by applying the added and removed items of each
        /// change event, and is rebuilt on load; Remove takes out one matching entry per removed
        /// item.
        /// </summary>
        protected List<AutoDiscoverResponse> selectedInstruments = new List<AutoDiscoverResponse>();

        public ConfigManagerHomePageControl(string configFolderPath)
        {
            InitializeComponent();
            Loaded += OnLoaded;
            ApexList.SelectedInstrumentChanged += (sender, e) =>
            {
                if (e.AddedItems?.Count > 0)
                {
                    foreach (var item in e.AddedItems)
                    {
                        if (item is AutoDiscoverResponse apexZ)
                        {
                            selectedInstruments.Add(apexZ);
                        }
                    }
                }

                if (e.RemovedItems?.Count > 0)
                {
                    foreach (var item in e.RemovedItems)
                    {
                        if (item is AutoDiscoverResponse apexZ)
                        {
                            selectedInstruments.Remove(apexZ);
                        }
                    }
                }

                // Enabled while at least one instrument is selected; this handler was subscribed
                // first, so it runs before OnSelectedApexResponse for the same change.
                btnDownloadConfig.IsEnabled = instrumentSelected;
            };
            // Picking an instrument and a file offers the upload; a double-click on an instrument
            // opens it for configuring.
            ApexList.SelectedInstrumentChanged += OnSelectedApexResponse;
            ApexList.ApexSelected += AutoDiscoveryWindowOnApexSelected;
            ConfigFileList.SelectedConfigChanged += OnSelectedConfig;
            ConfigFileList.DirectoryPath = configFolderPath;
            ConfigFileList.ConfigFileSelected += ConfigFileListOnConfigFileSelected;
        }

        #region public

        public bool instrumentSelected { get { return selectedInstruments.Count > 0; } }

        /// <summary>
        /// Hidden rather than Collapsed keeps the button's layout space while it is invisible.
        /// </summary>
        private bool EnableConfigUpload
        {
            get { return enableConfigUpload; }
            set
            {
                if (enableConfigUpload == value) return;
                btnUploadConfig.Visibility = value ? Visibility.Visible : Visibility.Hidden;
                enableConfigUpload = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// ApexSelected and OnFind both land here; EditInstrument is raised only if the live
        /// connection check succeeds, and this async void handler returns to its caller at the
        /// first await.
        /// </summary>
        private async void AutoDiscoveryWindowOnApexSelected(object sender, AutoDiscoverResponse autoDiscoverResponse)
        {
            var selectedInstrument = autoDiscoverResponse;
            var canUse = await CheckIfInstrumentIsConfigurable(selectedInstrument);
            if (!canUse)
                return;

            EditInstrument?.Invoke(this, selectedInstrument);
        }

        public bool RemoveFailedConnection(string conenctionName)
        {
            ApexList.RemoveApexZResponseFromList(conenctionName);
            return true;
        }

        /// <summary>
        /// Returns false for null firmware or Mean and, for an out-of-range version, after a
        /// message box; at 2.0 and up the user can open the download page. int.Parse throws on a
        /// non-numeric Mean: from CheckIfInstrumentIsConfigurable that lands in its catch, from
        /// OnSaveConfigFiles it propagates.
        /// </summary>
        private bool ValidFirmware(AutoDiscoveryFirmware firmware)
        {
            if (firmware == null)
                return false;

            var mean = firmware.Mean;
            if (mean == null)
                return false;

            var check = int.Parse(mean.Replace(".", string.Empty));

            if (check < MIN_MEAN_FIRMWARE)
            {
                MessageBox.Show("Configuration Manager requires instrument firmware 1.01.010 and above.", "Invalid Firmware", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return false;
            }

            if (check >= UNSUPPORTED_MEAN_FIRMWARE)
            {
                var result = MessageBox.Show("You need LMS XChange for firmware 2.0 or higher. You can download it at:\nwww.instrument-vendor.example/en/software-firmware-downloads\n\nWould you like to visit?",
                "Invalid Firmware", MessageBoxButton.YesNo, MessageBoxImage.Exclamation);
                if (result == MessageBoxResult.Yes)
                {
                Process.Start("https://www.instrument-vendor.example/en/software-firmware-downloads");
                }
                return false;
            }

            return true;
        }

        /// <summary>
        /// Turns the upload button on once both an instrument and a file are selected; it never
        /// turns it off, which only a lost selection in either grid does.
        /// </summary>
        private void CheckForConfigUpload()
        {
            if (EnableConfigUpload)
                return;

            if (apexZResponseSelected && configFileSelected)
                EnableConfigUpload = true;
        }

        /// <summary>
        /// Reads the list's own selection rather than SelectedInstrument. A failed cast, an empty
        /// selection or a null status or RunningStatus all give false, since null compares unequal
        /// to "IDLE".
        /// </summary>
        protected bool SelectionIsConfigurable()
        {
            var firstInstrument = (ApexList as ApexAutoDiscoveryList)?.SelectedInstruments?.FirstOrDefault();

            if (firstInstrument == null)
                return false;

            return firstInstrument.CurrentStatus?.RunningStatus?.ToUpper() == "IDLE";
        }

        private void ConfigFileListOnConfigFileSelected(ApexZConfigFileViewModel instrumentConfigProp)
        {
            EditConfig?.Invoke(this, instrumentConfigProp);
        }

        protected void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        #endregion

        #region private

        /// <summary>
        /// A null UsersEnabled throws instead of returning; inside CheckIfInstrumentIsConfigurable
        /// that exception is caught, so the user sees the communication error and the connection is
        /// removed from the list.
        /// </summary>
        private bool InstrumentNeedsAuth(AutoDiscoverResponse selectedInstrument)
        {
            if (selectedInstrument.CurrentStatus.UsersEnabled != null)
            {
                return selectedInstrument.CurrentStatus.UsersEnabled.Value;
            }
            throw new Exception("Can't login to older firmware version");
        }

        /// <summary>
        /// The login window is modal, so Authenticated is read only after it closes.
        /// </summary>
        private bool LogInToInstrument(AutoDiscoverResponse selectedInstrument)
        {
            var window = new ApexZLoginWindow(selectedInstrument);
            window.ShowDialogWithParent(this);
            return window.Authenticated;
        }

        /// <summary>
        /// Chooses the config type from the picked item's text, testing "50" before "3", so a label
        /// containing both yields ApexZ50 and text with neither creates nothing. Resetting
        /// SelectedItem lets the same entry be picked again; the SelectionChanged that reset raises
        /// has no selected item, fails the pattern check and does nothing.
        /// </summary>
        private void NewConfiguration(object sender, SelectionChangedEventArgs e)
        {
            if (sender is ListBox listBox && listBox.SelectedItem is ListBoxItem selectedItem)
            {
                if (selectedItem.Content.ToString().Contains("50"))
                {
                    ConfigFileList.CreateNewConfig(ApexZDriver.Instrument.ApexConfigType.ApexZ50);
                }
                else if(selectedItem.Content.ToString().Contains("3"))
                {
                    ConfigFileList.CreateNewConfig(ApexZDriver.Instrument.ApexConfigType.ApexZ3);
                }
                listBox.SelectedItem = null;
                NewConfigButton.IsOpen = false;
            }
        }

        /// <summary>
        /// Rebuilds selectedInstruments from the list's current selection on each load. ToList
        /// copies before the loop; if ApexList is not an ApexAutoDiscoveryList, the fallback is the
        /// just-cleared list itself, so nothing is added.
        /// </summary>
        private void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            selectedInstruments.Clear();

            var newItemsSource = (ApexList as ApexAutoDiscoveryList)?.SelectedInstruments?.ToList() ?? selectedInstruments;
            foreach (var previousSelectedInstrument in newItemsSource)
            {
                selectedInstruments.Add(previousSelectedInstrument);
            }

            btnDownloadConfig.IsEnabled = instrumentSelected;

        }

        /// <summary>
        /// First throws when nothing is selected; the button is enabled only while
        /// selectedInstruments is non-empty. Disabling it during the save keeps a second save from
        /// starting before the first finishes.
        /// </summary>
        private async void OnSaveConfigFiles(object sender, RoutedEventArgs e)
        {
            if (!ValidFirmware(ApexList.SelectedInstruments.First().Firmware))
            {
                return;
            }
            btnDownloadConfig.IsEnabled = false;
            await ConfigFileList.SaveInstrumentConfigToFile(ApexList.SelectedInstruments.First());
            btnDownloadConfig.IsEnabled = true;
        }

        private void OnSelectedApexResponse(object sender, SelectionChangeEventArgs e)
        {
            if (!(sender is RadGridView gridView))
                return;

            if (!(gridView.SelectedItem is AutoDiscoverResponse selectedElem))
            {
                SelectedInstrument = null;
                EnableConfigUpload = apexZResponseSelected = false;
                return;
            }

            SelectedInstrument = selectedElem;

            apexZResponseSelected = true;
            CheckForConfigUpload();

            CanConfigure = SelectionIsConfigurable();
        }

        private void ConfigManagerHomePageControl_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "RunningStatus")
            {
                CanConfigure = SelectionIsConfigurable();
            }
        }

        private void OnSelectedConfig(object sender, SelectionChangeEventArgs e)
        {
            if (!(sender is RadGridView gridView))
                return;

            if (!(gridView.SelectedItem is ApexZConfigFileViewModel selectedFile))
            {
                // A lost file selection hides the upload button and forgets the file, so
                // OnUploadConfig stops at its null check.
                EnableConfigUpload = configFileSelected = false;
                selectedConfigFile = null;
                return;
            }

            selectedConfigFile = selectedFile;
            configFileSelected = true;
            CheckForConfigUpload();
        }

        /// <summary>
        /// Order of checks: open a connection, read fresh InstrumentInfo, close it, then require
        /// IDLE status, valid firmware and, when users are enabled, a login. Only after all pass is
        /// the fresh data copied into the caller's instrument. Any exception shows a generic error,
        /// removes the connection from the list and yields false.
        /// </summary>
        private async Task<bool> CheckIfInstrumentIsConfigurable(AutoDiscoverResponse instrument)
        {
            try
            {
                // ConfigureAwait(true) resumes on the UI thread, which the message boxes and login
                // window shown later require.
                var connection = await ApexFactory.Connect(instrument, false, 20000).ConfigureAwait(true);

                var updatedInstrument = connection.InstrumentInfo;

                await connection.Close(true, true, false);
                await Task.Delay(250);

                if (updatedInstrument == null)
                {
                    return false;
                }

                // A null RunningStatus makes ToUpper throw, which the catch below turns into the
                // communication error.
                if (updatedInstrument.CurrentStatus.RunningStatus.ToUpper() != "IDLE")
                {
                    MessageBox.Show("The instrument is busy, if it is sampling stop it before configuring.", "Instrument Is Busy", MessageBoxButton.OK,
                        MessageBoxImage.Asterisk);
                    return false;
                }

                var updatedFirmware = updatedInstrument.Firmware;

                if (!ValidFirmware(updatedFirmware))
                    return false;

                if (InstrumentNeedsAuth(updatedInstrument))
                {
                    if (!LogInToInstrument(updatedInstrument))
                        return false;
                }

                instrument.Copy(updatedInstrument);

                return true;
            }
            catch (Exception)
            {
                MessageBox.Show("Error communicating with instrument please try again");
                RemoveFailedConnection(instrument.ConnectionName);
            }
            return false;
        }

        private async void OnUploadConfig(object sender, RoutedEventArgs e)
        {
            // The instrument check, with any dialogs it shows, runs before the file is tested;
            // both must pass before the user is asked to confirm and the modal upload window
            // opens.
            var instrumentCanBeUsed = await CheckIfInstrumentIsConfigurable(SelectedInstrument);
            if (selectedConfigFile == null || !instrumentCanBeUsed)
                return;

            var result = MessageBox.Show($"Are you sure you want to load {selectedConfigFile.Name} configuration file to {SelectedInstrument.Name} instrument?", "Configuration Upload", MessageBoxButton.YesNo);
            if (result != MessageBoxResult.Yes)
                return;

            var window = new ApexUploadConfigWindow(SelectedInstrument, selectedConfigFile);
            window.ShowDialogWithParent(this);
        }

        private void OnFind(object sender, RoutedEventArgs e)
        {
            var window = new ApexFindWindow()
            {
                Owner = this.ParentOfType<Window>(),
                WindowStartupLocation = WindowStartupLocation.CenterOwner,
            };

            window.ShowDialog();

            // A null Instrument after the modal find window closes means nothing was picked;
            // otherwise it takes the same path as a selection in the list.
            if (window.Instrument == null)
                return;

            AutoDiscoveryWindowOnApexSelected(this, window.Instrument);
        }

        private void OnManuallyUsbScan(object sender, RoutedEventArgs e)
        {
            ApexList?.USBManualScan();
        }

        #endregion
    }
}
