/*
 * Opens a full connection to the chosen instrument when the control loads and wraps it in a view
 * model matched to the driver version. The user then moves from location selection to a preview of
 * the records. That view model becomes the DataContext, so the panels placed in MainPanel work on
 * the same object, and the window's save callback is attached to it. Unloading closes the view
 * model. The location panel's back button raises OnBackClicked so the hosting window can show its
 * picker again.
 */
using System;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using ApexZDriver.Communication.Concretes;
using ApexZDriver.Instrument.JsonInterfaces;
using ApexZDriver.v101;
using ApexZDriver.v200;
using ApexZDriver.v210;
using ApexZDriver.v220;
using ApexZDriver.v230;
using ApexZDriver.v240;
using ApexZDriver.v200.Concretes.DataDownload;
using QuaveTix.Helpers;
using QuaveTix.ViewModels.DataDownload;
using BulkDataRecords = ApexZDriver.v101.Concretes.BulkDataRecords;

namespace QuaveTix.Views.ApexDataDownload
{
    public partial class DataDownloadWizard
    {
        #region Fields

        private readonly string commandName;

        private readonly Func<ApexZDriver.v200.Concretes.DataDownload.BulkDataRecords, Task<bool>> onSaveData;

        private AutoDiscoverResponse apex;

        #endregion Fields

        #region Constructors

        public DataDownloadWizard(AutoDiscoverResponse apex, string commandName, Func<ApexZDriver.v200.Concretes.DataDownload.BulkDataRecords, Task<bool>> onSaveData)
        {
            this.apex = apex;
            this.commandName = commandName;
            this.onSaveData = onSaveData;
            InitializeComponent();

            Loaded += OnLoaded;
            Unloaded += OnUnloaded;
        }

        #endregion Constructors

        #region Events

        /// <summary>
        /// Raised when the user backs out of location selection. The owner subscribes to it to
        /// restore its instrument picker.
        /// </summary>
        public event Action OnBackClicked;

        #endregion Events

        #region Properties

        public bool Downloaded
        {
            get;
            private set;
        }

        public IBufferData ViewModel { get; set; }

        #endregion Properties

        #region Methods

        private void LoadAutoDiscovery()
        {
            OnBackClicked?.Invoke();
        }

        private void LoadLocationSelect()
        {
            var panel = new SelectLocationPanel(ViewModel);
            panel.OnLocationSelected += LocationsSelected;
            panel.OnBackClicked += LoadAutoDiscovery;
            MainPanel.Content = panel;
        }

        private void LocationsSelected()
        {
            // The preview panel gets the view model from the DataContext inherited from this
            // control, not through its constructor.
            MainPanel.Content = new PreviewDownloadedDataPanel(commandName);
        }

        private void OnUnloaded(object sender, RoutedEventArgs routedEventArgs)
        {
            // Null-conditional because the control can unload before OnLoaded has built a view
            // model, for example while the connection is still pending or after it failed.
            ViewModel?.Close();
        }

        private async void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            try
            {
                var instrument = await ApexFactory.Connect(apex, true).ConfigureAwait(true);
                // v101 instruments get ApexBufferedDataViewModel, and v200 through v240 all share
                // ApexBufferedDataViewModel200. A type that matches no case leaves ViewModel as it
                // was, which is null on a first load.
                switch (instrument)
                {
                    case ApexZDriver.v101.ApexZInstrument apexZInstrument:
                        ViewModel = new ApexBufferedDataViewModel(apexZInstrument, apex);
                        ViewModel.OnSaveData = onSaveData;
                        break;
                    case ApexZDriver.v200.ApexZInstrument apexZInstrument:
                        ViewModel = new QuaveTix.ViewModels.DataDownload.ApexBufferedDataViewModel200(apexZInstrument, apex);
                        ViewModel.OnSaveData = onSaveData; 
                        break;

                    case ApexZDriver.v210.ApexZInstrument apexZInstrument:
                        ViewModel = new QuaveTix.ViewModels.DataDownload.ApexBufferedDataViewModel200(apexZInstrument, apex);
                        ViewModel.OnSaveData = onSaveData;

                        break;

                    case ApexZDriver.v220.ApexZInstrument apexZInstrument:
                        ViewModel = new QuaveTix.ViewModels.DataDownload.ApexBufferedDataViewModel200(apexZInstrument, apex);
                        ViewModel.OnSaveData = onSaveData;
                        break;

                    case ApexZDriver.v230.ApexZInstrument apexZInstrument:
                        ViewModel = new QuaveTix.ViewModels.DataDownload.ApexBufferedDataViewModel200(apexZInstrument, apex);
                        ViewModel.OnSaveData = onSaveData;
                        break;

                    case ApexZDriver.v240.ApexZInstrument apexZInstrument:
                        ViewModel = new QuaveTix.ViewModels.DataDownload.ApexBufferedDataViewModel200(apexZInstrument, apex);
                        ViewModel.OnSaveData = onSaveData;
                        break;
                }

                // Set before LoadLocationSelect, so the panels built next already inherit the view
                // model as their DataContext.
                DataContext = ViewModel;
                LoadLocationSelect();
            }
            catch (Exception)
            {
                // Any failure to connect or build the view model ends here, before a location
                // panel is shown.
                this.ErrorAndClose();
            }
        }

        #endregion Methods
    }
}
