/*
 * Turns validation on for every location in the view model's Locations.Items when the panel loads
 * and off again when it unloads, with a field carrying the collection between the two events.
 */
using QuaveTix.ViewModels;
using QuaveTix.ViewModels.Locations;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace QuaveTix.Views.ApexConfigView.Locations
{    
    public partial class LocationPanel : UserControl
    {
        /// <summary>
        /// Set only on load; unload reads this same collection, so the locations switched off are
        /// those of the context seen at load time.
        /// </summary>
        ObservableCollection<LocationViewModel> locations;

        public LocationPanel()
        {
            InitializeComponent();
            Loaded += LocationPanel_Loaded;
            Unloaded += LocationPanel_Unloaded;
        }

        void LocationPanel_Unloaded(object sender, RoutedEventArgs e)
        {
            if (locations == null) return;
            foreach (LocationViewModel location in locations)
                location.EnableValidation = false;
        }

        void LocationPanel_Loaded(object sender, RoutedEventArgs e)
        {
            var dataContext = DataContext as ApexZViewModelBase;
            if (dataContext?.Locations == null)
                return;

            locations = dataContext.Locations.Items;
            foreach (var location in locations)
                location.EnableValidation = true;

        }
    }
}
