/*
 * User control that shows discovered instruments in a grid and exposes their selection to hosting
 * windows. It creates its own discovery view model, with this control's Dispatcher, and makes it
 * the DataContext. On Loaded it binds the grid to the view model's device collection and starts
 * discovery; on Unloaded it unbinds and stops. Discovery therefore runs only while the control is
 * loaded. Hosts tune scanning through pass-through properties and react to ApexSelected on a
 * double-click or SelectedInstrumentChanged.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using ApexZDriver.Communication.Concretes;
using QuaveTix.ViewModels.AutoDiscovery;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using Telerik.Windows.Controls.GridView.SearchPanel;

namespace QuaveTix.Views.AutoDiscovery
{
    /// <summary>
    /// Interaction logic for ApexAutoDiscoveryList.xaml
    /// </summary>
    public partial class ApexAutoDiscoveryList
    {
        #region Class Fields
        public static readonly DependencyProperty DisableUserEnabledInstrumentsProperty =
            DependencyProperty.Register(
                nameof(DisableUserEnabledInstruments), 
                typeof(bool),
                typeof(ApexAutoDiscoveryList), new PropertyMetadata(false));

        /// <summary>
        /// Serializes reads and writes of lastDoubleClicked in the double-click handler.
        /// </summary>
        private readonly object doubleClickLock = new object();
        #endregion
        #region Class Constructors

        public ApexAutoDiscoveryList()
        {
            InitializeComponent();

            autoDiscoveryViewModel = new AutoDiscoveryViewModel(Dispatcher, 10);
            DataContext = autoDiscoveryViewModel;

            DeviceView.SearchPanelVisibilityChanged += RadGridViewSearchPanelVisibilityChanged;
            DeviceView.MouseDoubleClick             += DeviceViewOnMouseDoubleClick;
            Loaded                                  += OnLoaded;
            Unloaded                                += OnUnloaded;
        }
        #endregion

        #region Class Events

        /// <summary>
        /// Raised with the grid's selected item on a double-click, at most once every five seconds.
        /// </summary>
        public event EventHandler<AutoDiscoverResponse> ApexSelected;

        public event EventHandler<SelectionChangeEventArgs> SelectedInstrumentChanged;
        #endregion

        /// <summary>
        /// MinValue lets the first double-click always pass the five-second check.
        /// </summary>
        private DateTime lastDoubleClicked = DateTime.MinValue;

        #region Class Properties

        public bool BufferDownloadOption
        {
            // The getter returns false if the column is missing; the setter requires the column to
            // exist.
            get => DataBufferColumn?.IsVisible ?? false;
            set => DataBufferColumn.IsVisible = value;
        }

        public bool CanUserSearch
        {
            get => autoDiscoveryViewModel?.CanUserSearch ?? false;
            set => autoDiscoveryViewModel.CanUserSearch = value;
        }

        public bool DisableUserEnabledInstruments
        {
            get => (bool)GetValue(DisableUserEnabledInstrumentsProperty);
            set => SetValue(DisableUserEnabledInstrumentsProperty, value);
        }

        public bool IncludeAllApex
        {
            get => autoDiscoveryViewModel?.IncludeAllApex ?? false;
            set => autoDiscoveryViewModel.IncludeAllApex = value;
        }

        public bool IncludeUSB
        {
            get => autoDiscoveryViewModel?.IncludeUSB ?? false;
            set => autoDiscoveryViewModel.IncludeUSB = value;
        }

        /// <summary>
        /// Re-reads the grid selection lazily on each enumeration; Cast throws if a selected item
        /// is not an AutoDiscoverResponse.
        /// </summary>
        public IEnumerable<AutoDiscoverResponse> SelectedInstruments
        {
            get => DeviceView.SelectedItems.Cast<AutoDiscoverResponse>();
        }

        

        public System.Windows.Controls.SelectionMode SelectionMode
        {
            get => DeviceView.SelectionMode;
            set => DeviceView.SelectionMode = value;
        }
        #endregion
        #region Class Methods

        public void USBManualScan()
        {
            autoDiscoveryViewModel.ManualUsbScan();
        }

        /// <summary>
        /// Always returns true, whether or not an entry matched.
        /// </summary>
        public bool RemoveApexZResponseFromList(string connectionName)
        {
            autoDiscoveryViewModel.RemoveApexResponseFromList(connectionName);
            return true;
        }

        /// <summary>
        /// Unbinds the grid, then stops discovery; Start rebinds it, so the control can be loaded
        /// again.
        /// </summary>
        public void Stop()
        {
            DeviceView.ItemsSource = null;
            autoDiscoveryViewModel.Stop();
        }
        #endregion
        #region Class Fields

        private readonly AutoDiscoveryViewModel autoDiscoveryViewModel;
        #endregion
        #region Class Methods

        private void DeviceViewOnMouseDoubleClick(object sender, MouseButtonEventArgs mouseButtonEventArgs)
        {
            lock (doubleClickLock)
            {
                // Example: a second double-click 3 s after the first is ignored, while one 6 s
                // after passes. The timestamp updates even when no row is selected, so a
                // double-click on empty space also starts a new five-second window.
                if ((DateTime.Now - lastDoubleClicked).TotalSeconds > 5)
                {
                    lastDoubleClicked = DateTime.Now;

                    if (((sender as RadGridView)?.SelectedItem is AutoDiscoverResponse selected))
                    {
                        ApexSelected?.Invoke(this, selected);
                    }
                }
            }
        }

        /// <summary>
        /// Forwards the grid's sender rather than this control.
        /// </summary>
        private void DeviceViewSelectionChanged(object sender, SelectionChangeEventArgs e)
        {
            SelectedInstrumentChanged?.Invoke(sender, e);
        }

        private void OnLoaded(object sender, System.Windows.RoutedEventArgs routedEventArgs)
        {
            Start();

            // Upon loading of the control, delay performing a full scan of USB devices by 5 seconds.
            System.Threading.Timer timer = null;
            // Fires once after 5000 ms because a period of -1 disables repeats, and the callback
            // then disposes the timer. The callback runs on a thread-pool thread, not the UI
            // thread.
            timer = new System.Threading.Timer(obj => 
            { 
                USBManualScan();
                timer.Dispose();
            }, 
            null, 5000, -1);
        }

        private void OnUnloaded(object sender, System.Windows.RoutedEventArgs routedEventArgs)
        {
            Stop();
        }

        private void RadGridViewSearchPanelVisibilityChanged(object sender, VisibilityChangedEventArgs e)
        {
            // When the search panel is collapsed while searching is allowed, this clears the
            // search text and shows the panel again, so the panel cannot stay hidden with a stale
            // filter.
            if (e.NewVisibility == System.Windows.Visibility.Collapsed &&
                autoDiscoveryViewModel.CanUserSearch)
            {
                (GridViewSearchPanelCommands.ClearSearchValue as RoutedUICommand)?.Execute(
                    null,
                    DeviceView.ChildrenOfType<GridViewSearchPanel>().FirstOrDefault());

                DeviceView.ShowSearchPanel = true;
            }
        }

        private void Start()
        {
            DeviceView.ItemsSource = autoDiscoveryViewModel.Devices;
            autoDiscoveryViewModel.Start();
        }

        private void DeviceView_OnRowLoaded(object sender, RowLoadedEventArgs e)
        {
            // Rows are disabled only when the host opts in.
            if (!DisableUserEnabledInstruments)
            {
                return;
            }

            if (!(e.DataElement is AutoDiscoverResponse response))
            {
                return;
            }

            try
            {
                var gridViewRowItem = e.Row;
                // A response whose status has UsersEnabled true gets a disabled row. If
                // CurrentStatus or UsersEnabled is null, the expression falls back to true and the
                // row stays enabled.
                gridViewRowItem.IsEnabled = !response.CurrentStatus?.UsersEnabled ?? true;
            }
            catch (Exception ex)
            {
                // Writes the exception to the console, then rethrows it unchanged.
                Console.WriteLine(ex);
                throw;
            }
        }
        #endregion
    }
}
