/*
 * Exposes locations as an ObservableCollection, so bound views see items being added and removed.
 */
using System.Collections.ObjectModel;

namespace QuaveTix.ViewModels.Locations
{
    public interface ILocationProvider
    {
	    ObservableCollection<LocationViewModel> Items { get; }
    }
}
