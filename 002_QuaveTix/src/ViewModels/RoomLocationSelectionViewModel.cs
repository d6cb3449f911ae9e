using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using QuaveTix.Helpers;
using QuaveTix.ViewModels.Locations;
using QuaveTix.ViewModels.Rooms;

namespace QuaveTix.ViewModels
{
    /// <summary>
    /// The locations a room may hold: its own and those in NO ROOM. Ticking one moves it into the
    /// room, unticking moves it back to NO ROOM.
    /// </summary>
    public class RoomLocationSelectionViewModel : INotifyPropertyChanged
    {
        public RoomLocationSelectionViewModel(RoomViewModel room, RoomViewModel noRoom)
        {
            this.Room = room;
            this.NoRoom = noRoom;
            // NO ROOM lists every location number, so its Locations are all the locations.
            this.AvailableLocations = new ObservableCollection<SelectableLocations>(
                noRoom.Locations
                    .Where(l => l.Room == room || l.Room == noRoom || l.Room == null)
                    .Select(l => new SelectableLocations(l, room, noRoom)));
        }

        public RoomViewModel Room { get; }

        public RoomViewModel NoRoom { get; }

        public ObservableCollection<SelectableLocations> AvailableLocations { get; }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
        {
            this.PropertyChanged?.Invoke(this, eventArgs);
        }
    }

    /// <summary>
    /// One location offered to a room, ticked while the room holds it.
    /// </summary>
    public class SelectableLocations : INotifyPropertyChanged
    {
        private readonly RoomViewModel room;
        private readonly RoomViewModel noRoom;

        public SelectableLocations(LocationViewModel location, RoomViewModel room, RoomViewModel noRoom)
        {
            this.Location = location;
            this.room = room;
            this.noRoom = noRoom;
        }

        public LocationViewModel Location { get; }

        public bool Selected
        {
            get { return this.Location.Room == this.room; }
            set
            {
                if (this.Selected == value) return;
                this.Location.Room = value ? this.room : this.noRoom;
                this.PropertyChanged?.Invoke(this, EventArgsCache.Selected);
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
    }
}
