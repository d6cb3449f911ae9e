/*
 * A modal window that lists locations 1 to 999 from LocationServices so the user can pick one.
 * Each entry keeps its index into LocationServices.Items, and selection changes update
 * SelectedLocation. OK closes the window only when a location is selected. Callers read ResultOk
 * and SelectedLocation after ShowDialog returns.
 */
namespace DortaTra.WpfForms.DataCollectionDownload
{
    using System;
    using System.Collections.ObjectModel;
    using System.Windows;
    using System.Windows.Controls;
    using Database.Locations;

    public partial class FormSelectLocation : Window
    {
        public ObservableCollection<LocationProperty> Locations {get; set; }
        /// <summary>
        /// Stays false unless OK succeeds, so closing the window any other way leaves it false.
        /// </summary>
        public bool ResultOk {get; set; }
        public LocationProperty SelectedLocation {get; set; }

        public FormSelectLocation()
        {
            this.InitializeComponent();
            this.LoadProperties();
            this.DataContext = this;

            this.LocationsListView.ItemsSource = this.Locations;
        }

        private void LoadProperties()
        {
            this.LocationsListView.Items.Clear();
            this.Locations = new ObservableCollection<LocationProperty>();

            // Indexes run from 1 to 999 inclusive. Each Index is later used to read the same entry
            // back from LocationServices.Items.
            for (var i = 1; i <= 999; i++)
            {
                var location = LocationServices.Items[i];
                var locationProperty = new LocationProperty
                { Index = i, Name = location.NameLong };
                this.Locations.Add(locationProperty);
            }

            this.LocationsListView.SelectedIndex = 0;
        }

        private void OnOk(object sender, RoutedEventArgs e)
        {
            // Without a selection, the warning is shown and the window stays open.
            if (this.SelectedLocation == null)
            {
                MessageBox.Show("Must select a location to synchronize", "Error", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            this.ResultOk = true;
            this.Close();
        }

        private void OnCancel(object sender, RoutedEventArgs e)
        {
            this.ResultOk = false;
            this.Close();
        }

        private void OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            var listView = sender as ListView;
            var selectedItem = listView?.SelectedItem as LocationProperty;
            // A cleared selection is ignored, so SelectedLocation keeps the last chosen item.
            if (selectedItem == null)
            {
                return;
            }
            this.SelectedLocation = selectedItem;
        }

        public class LocationProperty
        {
            public int Index { get; set; }
            public string Name { get; set; }
        }
    }
}
