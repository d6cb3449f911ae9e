/*
 * A Telerik window that enables validation on the Location of each available entry in a
 * RoomLocationSelectionViewModel when it loads. It disables validation again on unload and closes
 * when the save button is clicked.
 */
using QuaveTix.ViewModels;
using System.Collections.ObjectModel;
using System.Windows;
using Telerik.Windows.Controls;

namespace QuaveTix.Views.ApexConfigView.Locations
{
    public partial class SelectLocationWindow : RadWindow
    {
        /// <summary>
        /// Filled on load and reused on unload, so validation is switched off on the same entries
        /// it was switched on for, even if the DataContext changes in between.
        /// </summary>
        ObservableCollection<SelectableLocations> locations;

        public SelectLocationWindow()
        {
            InitializeComponent();
            Loaded += SelectLocationWindow_Loaded;
            Unloaded += SelectLocationWindow_Unloaded;

        }

        private void LocationsSaveButton_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        private void SelectLocationWindow_Loaded(object sender, RoutedEventArgs e)
        {
            var viewModel = DataContext as RoomLocationSelectionViewModel;
            if (viewModel?.AvailableLocations == null)
                return;

            locations = viewModel.AvailableLocations;
            foreach (var location in locations)
                location.Location.EnableValidation = true;

        }

        private void SelectLocationWindow_Unloaded(object sender, RoutedEventArgs e)
        {
            if (locations == null) return;
            foreach (SelectableLocations location in locations)
                location.Location.EnableValidation = false;
        }
    }
}
