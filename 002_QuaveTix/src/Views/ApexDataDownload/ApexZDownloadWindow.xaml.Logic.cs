/*
 * Lets the user pick an instrument from a discovery panel, checks it, and then swaps the window's
 * content to a download wizard. Picking calls OnDownloadData, which opens a short connection only
 * to read the instrument's status and requires an idle instrument and, when user accounts are on,
 * a login allowed to edit data records and export reports. A passing instrument goes to the wizard
 * together with the command text and save callback, and the wizard's back button re-runs
 * LoadAutoDiscovery to build a fresh picker.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using ApexZDriver.Communication.Concretes;
using ApexZDriver.Instrument.JsonInterfaces;
using QuaveTix.Helpers;
using QuaveTix.ViewModels.Instrument;
using QuaveTix.Views.Authentication;

namespace QuaveTix.Views.ApexDataDownload
{
    public partial class ApexZDownloadWindow
    {
        #region Fields

        private readonly Func<ApexZDriver.v200.Concretes.DataDownload.BulkDataRecords, Task<bool>> onSaveData;

        /// <summary>
        /// Passed to the wizard, which puts it on the preview panel's download button.
        /// </summary>
        private readonly string commandText;

        #endregion Fields

        #region Constructors

        public ApexZDownloadWindow(Func<ApexZDriver.v200.Concretes.DataDownload.BulkDataRecords, Task<bool>> onSaveData, string commandText)
        {
            this.onSaveData = onSaveData;
            this.commandText = commandText;
            InitializeComponent();
            LoadAutoDiscovery();
        }

        #endregion Constructors

        #region Methods

        private void LoadAutoDiscovery()
        {
            var panel = new SelectInstrumentPanel();
            panel.OnDownloadSelected += OnDownloadData;
            Content = panel;
        }

        /// <summary>
        /// Only the first response is used, and an empty sequence or a failed check leaves the
        /// picker in place. This is an async void handler, so CheckIfInstrumentCanDownload catches
        /// its own exceptions.
        /// </summary>
        private async void OnDownloadData(IEnumerable<AutoDiscoverResponse> autoDiscoverResponses)
        {
            var selectedInstrument = autoDiscoverResponses.FirstOrDefault();
            if (selectedInstrument != null && await CheckIfInstrumentCanDownload(selectedInstrument).ConfigureAwait(true))
            {
                var panel = new DataDownloadWizard(selectedInstrument, commandText, onSaveData);
                panel.OnBackClicked += LoadAutoDiscovery;
                Content = panel;
            }
        }

        private async Task<bool> CheckIfInstrumentCanDownload(AutoDiscoverResponse instrument)
        {
            try
            {
                // This connection is only used to read InstrumentInfo and is force-closed at once.
                // The wizard opens its own connection later, and the 250 ms delay comes between
                // the two.
                var apex = await ApexFactory.Connect(instrument, false, 20000).ConfigureAwait(true);
                var selectedInstrumentInfo = apex.InstrumentInfo;
                await apex.Close(forceTerminateConnection: true).ConfigureAwait(true);
                await Task.Delay(250).ConfigureAwait(true);
                // A missing status gives false with no message.
                if (selectedInstrumentInfo == null) return false;
                if (!String.Equals(selectedInstrumentInfo.CurrentStatus.RunningStatus, "IDLE", StringComparison.CurrentCultureIgnoreCase))
                {
                    System.Windows.MessageBox.Show(System.Windows.Window.GetWindow(this), "The instrument is busy, if it is sampling stop it before downloading.", @"Instrument Is Busy", MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    return false;
                }

                // When accounts are disabled, no login is needed. InstrumentNeedsAuth throws when
                // the status has no UsersEnabled value, so such instruments get the communication
                // error and are removed from the list.
                if (!InstrumentNeedsAuth(selectedInstrumentInfo)) return true;
                if (LogInToInstrument(selectedInstrumentInfo, out var loginModel))
                {
                    // Both permissions must be exactly true, so a null view model or a false or
                    // null flag gives the not-authorized message. A cancelled login skips the
                    // message and returns false.
                    if (loginModel != null &&
                        loginModel.LoggedInUserPermissions.mainScreenPermissions.dataRecordScreen.edit == true &&
                        loginModel != null &&
                        loginModel.LoggedInUserPermissions.dataReportScreenPermissions.exportDataReports.permission.execute == true)
                    {
                        return true;
                    }

                    System.Windows.MessageBox.Show(System.Windows.Window.GetWindow(this), "That user is not authorized to download data.", @"User not authorized", MessageBoxButton.OK, MessageBoxImage.Asterisk);
                }

                return false;
            }
            catch (Exception)
            {
                MessageBox.Show("Error communicating with instrument please try again");
                // Removal works here because the content only becomes the wizard after the check
                // passes.
                RemoveFailedConnection(instrument.ConnectionName);
            }
            return false;
        }

        private bool InstrumentNeedsAuth(AutoDiscoverResponse selectedInstrument)
        {
            if (selectedInstrument.CurrentStatus.UsersEnabled != null)
            {
                return (bool)selectedInstrument.CurrentStatus.UsersEnabled;
            }
            else
            {
                throw new System.Exception("Can't login to older firmware version");
            }
        }

        private bool LogInToInstrument(AutoDiscoverResponse selectedInstrument, out ApexZUserLoginViewModel loginModel)
        {
            // Shows the login window modally over this one. loginModel is null when that window's
            // DataContext is not an ApexZUserLoginViewModel.
            var window = new ApexZLoginWindow(selectedInstrument);
            window.ShowDialogWithParent(this);
            loginModel = window.DataContext as ApexZUserLoginViewModel;
            return window.Authenticated;
        }

        public bool RemoveFailedConnection(string connectionName)
        {
            // Returns false and changes nothing once the content is no longer the picker.
            if (!(Content is SelectInstrumentPanel selectInstrumentPanel))
            {
                return false;
            }

            selectInstrumentPanel.InstrumentList.RemoveApexZResponseFromList(connectionName);
            return true;
        }

        #endregion Methods
    }
}
