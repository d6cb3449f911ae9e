/*
 * Lets the user choose locations and an optional date range, then downloads their records and
 * saves them to the database. On load, per-location stats are fetched into the grid. Toggling the
 * filter or changing a date fetches them again, either for the chosen range or for all dates.
 * Download first stores the selected stats on the DataContext view model, then calls LoadData and
 * SaveToDatabase on the constructor's view model. Success sets Downloaded, after which the same
 * button closes the window. Controls are disabled around each call, and any exception goes to
 * ErrorAndClose.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using QuaveTix.Helpers;
using QuaveTix.ViewModels.DataDownload;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace QuaveTix.Views.ApexDataDownload
{
    /// <summary>
    ///   Interaction logic for SelectLocationPanel.xaml
    /// </summary>
    public partial class SelectLocationPanel
    {
        private readonly IBufferData viewModel;

        public SelectLocationPanel(IBufferData viewModel)
        {
            this.viewModel = viewModel;
            InitializeComponent();

            this.Loaded += OnLoaded;
            LocationList.SelectionChanged += LocationListOnSelectionChanged;
            LocationList.DataLoaded += LocationListOnDataLoaded;
            LocationList.GroupRowIsExpandedChanging += LocationListOnGroupRowIsExpandedChanging;
            var time = DateTime.Now;
            // The defaults cover the last day on hour boundaries: at 14:37 the start is yesterday
            // at 14:00 and the end is today at 15:00.
            StartDate.SelectedValue = new DateTime(time.Year, time.Month, time.Day, time.Hour,0,0).AddHours(-24);
            EndDate.SelectedValue = new DateTime(time.Year, time.Month, time.Day, time.Hour,0,0).AddHours(1);
            // The dates stay disabled until the filter box is checked and UpdateLocationStats
            // enables them.
            StartDate.IsEnabled = false;
            EndDate.IsEnabled = false;
            // Subscribed after the defaults are set, so those assignments do not go through
            // DateOnSelectionChanged.
            StartDate.SelectionChanged += DateOnSelectionChanged;
            EndDate.SelectionChanged += DateOnSelectionChanged;
        }

        public event Action OnBackClicked;
        public event Action OnLocationSelected;

        public IBufferData ApexDataViewModelViewModel => DataContext as IBufferData;
        public bool Downloaded { get; private set; }

        private async void DateFilterEnabled_OnChecked(object sender, RoutedEventArgs e)
        {
            // ConfigureAwait(true) keeps the continuation on the UI thread, which the control
            // updates in these methods need.
            await UpdateLocationStats().ConfigureAwait(true);
        }

        private async void DateOnSelectionChanged(object sender,
            SelectionChangedEventArgs selectionChangedEventArgs)
        {
            await UpdateLocationStats().ConfigureAwait(true);
        }

        private async Task<bool> DownloadData()
        {
            //Disable buttons to prevent app  state problems while downloading;
            BackButton.IsEnabled = false;
            DownloadButton.IsEnabled = false;

            DateFilterEnabled.IsEnabled = false;
            StartDate.IsEnabled = false;
            EndDate.IsEnabled = false;

            try
            {
                if (DateFilterEnabled.IsChecked == true)
                {
                    // An inverted range is swapped so LoadData receives the earlier date first;
                    // equal dates go through the else branch with no change.
                    if (StartDate.SelectedValue < EndDate.SelectedValue)
                    {
                        await viewModel.LoadData(StartDate.SelectedValue, EndDate.SelectedValue, false).ConfigureAwait(true);
                    }
                    else
                    {
                        await viewModel.LoadData(EndDate.SelectedValue, StartDate.SelectedValue, false).ConfigureAwait(true);
                    }
                }
                else
                {
                    // Without the filter, no date bounds are passed.
                    await viewModel.LoadData(null, null, false).ConfigureAwait(true);
                }
            }
            catch (Exception)
            {
                this.ErrorAndClose();
                return false;
            }

            try
            {
                // With no records the save is skipped and the busy indicator never shows.
                if ((viewModel?.DataRecords?.Count ?? 0) > 0)
                {
                    BusyIndicator.IsBusy = true;
                    BusyIndicator.IsIndeterminate = true;
                    BusyIndicator.BusyContent = "Saving Records to Database...";

                    await viewModel.SaveToDatabase().ConfigureAwait(true);

                    BusyIndicator.IsBusy = false;
                }

                DownloadButton.IsEnabled = true;
                // After the download the same button closes the window, handled by the
                // Downloaded check in OnDownloadClick.
                DownloadButton.Content = @"Close";
            }
            catch (Exception)
            {
                this.ErrorAndClose();
                return false;
            }
            // The back button, the filter box and the date pickers are not re-enabled after a
            // successful download.
            Downloaded = true;
            return true;
        }

        private void LocationListOnDataLoaded(object sender, EventArgs eventArgs)
        {
            // Enabled only when at least one location is selected; the groups are expanded so
            // every location row shows.
            DownloadButton.IsEnabled = (LocationList.SelectedItems?.Count ?? 0) > 0;
            LocationList.ExpandAllGroups();
        }

        private void LocationListOnGroupRowIsExpandedChanging(object sender,
            GroupRowCancelEventArgs groupRowCancelEventArgs)
        {
            // Aggregate ORs over every item without short-circuiting, giving true if any item in
            // the group is selected.
            if (groupRowCancelEventArgs.Row.Group.Items.Cast<object>()
                .Aggregate(false, (current, i) => current | LocationList.SelectedItems.Contains(i)))
            {
                // A group with any selected item is cleared entirely; otherwise every item in it
                // is selected.
                foreach (var item in groupRowCancelEventArgs.Row.Group.Items)
                    LocationList.SelectedItems.Remove(item);
            }
            else
            {
                foreach (var item in groupRowCancelEventArgs.Row.Group.Items)
                    LocationList.SelectedItems.Add(item);
            }
            LocationList.Focus();
            // Cancelling keeps the group's expanded state, so clicking a group row toggles
            // selection instead of collapsing the group.
            groupRowCancelEventArgs.Cancel = true;
        }

        private void LocationListOnSelectionChanged(object sender, SelectionChangeEventArgs selectionChangeEventArgs)
        {
            DownloadButton.IsEnabled = (LocationList.SelectedItems?.Count ?? 0) > 0;
        }

        private void OnBackClick(object sender, RoutedEventArgs e)
        {
            OnBackClicked?.Invoke();
        }

        private async void OnDownloadClick(object sender, RoutedEventArgs e)
        {
            if (Downloaded)
            {
                this.ParentOfType<Window>().Close();
                return;
            }
            // With an empty selection the button is disabled and the user is asked for a location
            // instead of downloading.
            if (LocationList.SelectedItems.Count == 0)
            {
                DownloadButton.IsEnabled = false;
                MessageBox.Show("Please Select a Location.");
                return;
            }

            // Cast requires every selected row to be a LocationDataStats.
            ApexDataViewModelViewModel.SelectedLocationDataStats = LocationList.SelectedItems
                .Cast<ApexZDriver.v200.Concretes.DataDownload.LocationDataStats>().ToList();

            await DownloadData().ConfigureAwait(true);
        }

        private async void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            // Stats already held by the view model are not fetched again when the panel loads a
            // second time.
            if ((viewModel.LocationDataStats?.Count ?? 0) > 0)
                return;
            await UpdateLocationStats().ConfigureAwait(true);
        }

        private async Task UpdateLocationStats()
        {
            try
            {
                var selection = DateFilterEnabled.IsChecked;
                DownloadButton.IsEnabled = false;
                DateFilterEnabled.IsEnabled = false;
                BackButton.IsEnabled = false;

                // An indeterminate (null) checkbox loads nothing and leaves the date pickers as
                // they were.
                if (selection != null)
                {
                    StartDate.IsEnabled = selection.Value;
                    EndDate.IsEnabled = selection.Value;
                    if (selection.Value == true)
                    {
                        //dates are enabled, get stats on those dates.
                        await viewModel.LoadLocationStats(StartDate.SelectedValue, EndDate.SelectedValue)
                            .ConfigureAwait(true);
                    }
                    else
                    {
                        //dates are disabled, get all bounds
                        await viewModel.LoadLocationStats(null, null).ConfigureAwait(true);
                    }
                }

                // The download button is not re-enabled here; LocationListOnDataLoaded and
                // LocationListOnSelectionChanged set it from the selection count.
                BackButton.IsEnabled = true;
                DateFilterEnabled.IsEnabled = true;
            }
            catch (Exception)
            {
                this.ErrorAndClose();
            }
        }
    }
}
