/*
 * Keeps the editable list of rooms plus a synthetic 'No Room' entry numbered 0, appended last at
 * construction, which stands for unassigned locations. Rooms are added in two steps: CreateRoom
 * builds an unnumbered room when one may be added, and InsertRoom numbers it, adds it and moves
 * the lowest-numbered unassigned location into it. Locations find their room by number through
 * LinkToRoom, so Items must be complete before that runs.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using ApexZDriver.v101.Concretes;
using QuaveTix.Helpers;
using QuaveTix.ViewModels.Locations;

namespace QuaveTix.ViewModels.Rooms
{
    public class RoomsViewModel : IRoomProvider, INotifyPropertyChanged
    {
        private readonly ILocationProvider locations;

        private RoomViewModel noRoom;
        public RoomViewModel NoRoom
        {
            get { return this.noRoom; }

            private set
            {
                if (Equals(this.noRoom, value))
                {
                    return;
                }

                this.noRoom = value;

                this.OnPropertyChanged(EventArgsCache.NoRoom);
            }
        }

        private int count;

        public RoomsViewModel(IEnumerable<Room> rooms, ILocationProvider locations)
        {
            // Must be assigned before CreateNoRoom, which passes it to the 'No Room' view model.
            this.locations = locations;
            CreateNoRoom();

            this.Items = new ObservableCollection<RoomViewModel>( // Observable Collection does not have AddRange
                rooms.Select(room => new RoomViewModel(room, locations)).ToList()) { NoRoom };

            // Example: three saved rooms give four items and a Count of 3.
            this.Count = Items.Count - 1; // Removed the NO ROOM

            // Runs after Items is set because LinkToRoom searches it; a location whose room number
            // is 0 links to NoRoom.
            foreach (var locationViewModel in locations.Items)
            {
                locationViewModel.LinkToRoom(this);
            }
        }

        /// <summary>
        /// Creates the 'NO ROOM' element required.
        /// </summary>
        protected void CreateNoRoom()
        {
            var locationIds = new ObservableCollection<int>();

            // NoRoom lists location numbers 1 through 999, so its Locations property matches any
            // location in that range; AddLocation and RemoveLocation ignore room 0, so those calls
            // leave this list unchanged.
            for (int i = 1; i < 1000; i++)
            {
                locationIds.Add(i);
            }

            this.NoRoom = new RoomViewModel(new Room { RoomNumber = 0, Name = "No Room", Locations = locationIds }, locations);
        }

        public int Count
        {
            get { return this.count; }

            private set
            {
                if (this.count == value)
                {
                    return;
                }

                this.count = value;

                this.OnPropertyChanged(EventArgsCache.Count);
            }
        }

        private ObservableCollection<RoomViewModel> items;
        public ObservableCollection<RoomViewModel> Items
        {
            get { return this.items; }

            private set
            {
                if (Equals(this.items, value))
                {
                    return;
                }

                this.items = value;

                this.OnPropertyChanged(EventArgsCache.Items);
            }
        }

        public static int MaxRooms
        {
            get { return 50; }
        }

        public IList<Room> GetRooms()
        {
            return Items
                .Where(r => !r.IsNoRoom())
                .Select(r => r.Room).ToList();
        }

        public void Remove(RoomViewModel room)
        {
            room.Unlink(NoRoom); // remap all locations to 'NO ROOM'
            Items.Remove(room);
        }

        public RoomViewModel CreateRoom()
        {
            // Items includes NoRoom, so Items.Count <= MaxRooms allows creation while there are at
            // most 49 real rooms, giving a ceiling of 50; an unassigned location is also required,
            // since InsertRoom fails without one.
            if (locations.Items.FirstOrDefault(l => l.Room == NoRoom) != null
                && Items.Count <= MaxRooms)
            {
                // The room is not added to Items and keeps placeholder number -1 until InsertRoom
                // assigns a real one.
                return new RoomViewModel(
                    new Room
                    {
                        Locations = new ObservableCollection<int>(),
                        Recipes = new List<int> { 0 },
                        RoomNumber = -1,
                        Type = "userGenerated"
                    },
                    locations);
            }

            return null;
        }

        public RoomViewModel InsertRoom(RoomViewModel newRoom)
        {
            var location = locations.Items.OrderBy(l => l.locationNumber).FirstOrDefault(l => l.Room == NoRoom);

            if (location != null)
            {
                // Rooms always start counting at 1... 'NO ROOM' is always a zero
                newRoom.RoomNumber = Items.Count;
                this.Items.Add(newRoom);
                this.Count = newRoom.RoomNumber;
                // Must follow the RoomNumber assignment, because the Room setter copies the room's
                // number into the location; example: with three real rooms Items.Count is 4, so
                // the new room and its first location both get number 4.
                location.Room = newRoom;

                return newRoom;
            }
            // With no unassigned location, newRoom stays out of Items and is left unnumbered.
            return null;
        }

        /// <summary>
        /// Accounts for the remapped recipes.  Those that might have been greater than the removed one need to be decremented.
        /// </summary>
        /// <param name="recipe">deleted recipe</param>
        public void RecipeDeleted(RecipeViewModel recipe)
        {
            // NoRoom is visited too; RoomViewModel.RecipeDeleted returns early when a room's
            // recipe list is null.
            foreach (var room in Items)
            {
                room.RecipeDeleted(recipe);
            }
        }

        public void Rebuild()
        {
            var list = Items.ToList();
            // A new collection instance fails the reference Equals check in the setter, so
            // PropertyChanged fires for Items and bindings reload the same rooms in the same
            // order.
            Items = new ObservableCollection<RoomViewModel>(list);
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
