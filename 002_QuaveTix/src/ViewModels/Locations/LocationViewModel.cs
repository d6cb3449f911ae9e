/*
 * Wraps one Location model for editing, writing name and room changes straight into it and keeping
 * the owning rooms' location lists in step when the room is reassigned.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ApexZDriver.v101.Concretes;
using QuaveTix.Helpers;
using QuaveTix.ViewModels.Rooms;

namespace QuaveTix.ViewModels.Locations
{
    public class LocationViewModel : ValidationViewModel
    {
        private readonly Location loc;
        private RoomViewModel room;

        public LocationViewModel(Location loc)
        {
            this.loc = loc;
        }

        public Location Location
        {
            get { return loc; }
        }

        public int locationNumber
        {
            get { return this.loc.locationNumber; }
        }

        public string Name
        {
            get { return this.loc.name; }

            set
            {
                if (string.Equals(this.Name, value, StringComparison.Ordinal))
                {
                    return;
                }

                this.loc.name = value;

                this.OnPropertyChanged("Name");
            }
        }

        public RoomViewModel Room
        {
            get
            {
                return this.room;
            }

            set
            {
                // Reassignment removes this location from the old room before adding it to the new
                // one; value must not be null, since its RoomNumber is read unconditionally. Room
                // 0 ignores both calls, so moving into or out of it changes only the other room's
                // list.
                if (this.room != value)
                {
                    this.room?.RemoveLocation(this);

                    this.loc.roomNumber = value.RoomNumber;
                    this.room = value;

                    this.OnPropertyChanged("Room");

                    this.room.AddLocation(this);
                }
            }
        }

        /// <summary>
        /// Example: with rooms 1, 2 and 3 and room 2 deleted, a location in room 3 becomes room 2;
        /// one in room 0, room 1 or the deleted room itself keeps its number.
        /// </summary>
        public void RoomDeleted(RoomViewModel room)
        {
            // since rooms start counting at 1 and NO ROOM is zero... just remap everything greater than the removed one
            if (loc.roomNumber > room.RoomNumber)
            {
                loc.roomNumber--;
            }
        }

        public void LinkToRoom(IRoomProvider rooms)
        {
            // Writes the field directly, so no room lists change and no PropertyChanged is raised;
            // with no room of that number, Room becomes null.
            this.room = rooms.Items.FirstOrDefault(r => r.RoomNumber == this.loc.roomNumber);
        }

        protected string NameValidator()
        {
            var errorMessage = string.Empty;

            if (string.IsNullOrEmpty(this.Name))
            {
                errorMessage = "Location name is required.";
            }

            return errorMessage;
        }

        protected override Dictionary<string, KeyValuePairMutable<bool, Func<string>>> GetValidators()
        {
            var validators = new Dictionary<string, KeyValuePairMutable<bool, Func<string>>>
            {
                { "Name", new KeyValuePairMutable<bool, Func<string>>(true, NameValidator) },
                { "ViewIsValid", new KeyValuePairMutable<bool, Func<string>>(true, ViewValidator) }
            };

            return validators;
        }
    }
}
