/*
 * Holds one view model for each supplied Location, in input order, and exposes them to rooms
 * through ILocationProvider; GetLocations hands back the underlying models.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using ApexZDriver.v101.Concretes;

namespace QuaveTix.ViewModels.Locations
{
    public class LocationsViewModel : ILocationProvider, INotifyPropertyChanged
    {
        public LocationsViewModel(IEnumerable<Location> locations)
        {
            this.Items = new ObservableCollection<LocationViewModel>(locations.Select(loc => new LocationViewModel(loc)).ToList()); // AddRange does not exist on ObservableCollection
        }

        /// <summary>
        /// Read live from Items, but no change notification is raised when items are added or
        /// removed.
        /// </summary>
        public int Count
        {
            get { return this.Items.Count; }
        }


        public ObservableCollection<LocationViewModel> Items { get; }

        public IList<Location> GetLocations()
        {
            // Returns a new list on each call, in the collection's current order.
            return Items.Select(l => l.Location).ToList();
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
        {
            var handler = this.PropertyChanged;
            if (handler != null)
            {
                handler(this, eventArgs);
            }
        }
    }
}
