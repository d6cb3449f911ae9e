using System;
using System.Collections.Generic;
using System.Linq;
using ApexZDriver.v101.Concretes;
using QuaveTix.Helpers;
using QuaveTix.ViewModels.Locations;

namespace QuaveTix.ViewModels.Rooms
{
    /// <summary>
    /// Wraps one Room. Membership is kept as location numbers in Room.Locations, not as view model
    /// references.
    /// </summary>
    public class RoomViewModel : ValidationViewModel
    {
        private readonly ILocationProvider locationProvider;

        private readonly Room room;

        private int locationCount;

        public RoomViewModel(Room room, ILocationProvider locationProvider)
        {
            this.room = room;
            this.locationProvider = locationProvider;

            // LocationCount changes only through AddLocation and RemoveLocation; edits made
            // directly to Room.Locations do not refresh it.
            this.LocationCount = this.room.Locations.Count;
        }

        public int LocationCount
        {
            get { return this.locationCount; }
            private set
            {
                if (this.locationCount == value)
                {
                    return;
                }

                this.locationCount = value;

                this.OnPropertyChanged("LocationCount");
            }
        }

        public IEnumerable<LocationViewModel> Locations
        {
            // Recomputed on every read; numbers with no matching location in the provider are left
            // out.
            get { return this.locationProvider.Items.Where(l => this.room.Locations.Contains(l.locationNumber)); }
        }

        public string Name
        {
            get { return this.room.Name; }

            set
            {
                if (string.Equals(this.Name, value, StringComparison.Ordinal))
                {
                    return;
                }

                this.room.Name = value;

                this.OnPropertyChanged("Name");
            }
        }

        public int RoomNumber
        {
            get { return this.room.RoomNumber; }

            set
            {
                if (this.RoomNumber == value)
                {
                    return;
                }

                this.room.RoomNumber = value;

                this.OnPropertyChanged("RoomNumber");
            }
        }

        public Room Room
        {
            get { return this.room; }
        }

        /// <summary>
        /// Adds a location to the room object.
        /// </summary>
        /// <param name="locationViewModel">Location to be added.</param>
        /// <example>AddLocation(LocationViewModel locationViewModel)</example>
        public void AddLocation(LocationViewModel locationViewModel)
        {
            // NO ROOM keeps its fixed 1–999 list, so adds and removes on it are ignored and it
            // still matches every location.
            if(!IsNoRoom())
            {
                this.room.Locations.Add(locationViewModel.locationNumber);
                this.LocationCount = this.room.Locations.Count;
            }
        }

        /// <summary>
        /// Removes a location to the room object.
        /// </summary>
        /// <param name="locationViewModel">Location to be removed.</param>
        /// <example>RemoveLocation(LocationViewModel locationViewModel)</example>
        public void RemoveLocation(LocationViewModel locationViewModel)
        {
            if(!IsNoRoom())
            {
                this.room.Locations.Remove(locationViewModel.locationNumber);
                this.LocationCount = this.room.Locations.Count;
            }
        }

        /// <summary>
        /// Removes a recipe from the room object.
        /// </summary>
        /// <param name="recipe">Recipe to be removed.</param>
        /// <example>RemoveRecipe(RecipeViewModel recipe)</example>
        public void RemoveRecipe(RecipeViewModel recipe)
        {
            if(!IsNoRoom())
            {
                // List.Remove drops only the first matching entry.
                this.room.Recipes.Remove(recipe.Recipe.recipeNumber);
            }
        }

        /// <summary>
        /// Indicates whether the room in question is the 'NO ROOM' room.
        /// </summary>
        /// <returns>True if it is the 'NO ROOM' room.  False otherwise.</returns>
        /// <example>IsNoRoom()</example>
        public bool IsNoRoom()
        {
            // Identity rests on the number alone: any room set to number 0 counts as NO ROOM, and
            // a new room at -1 does not.
            return this.room.RoomNumber == 0;
        }

        /// <summary>
        /// Adds a recipe to the room object.
        /// </summary>
        /// <param name="recipe">Recipe to be added.</param>
        /// <example>AddRecipe(RecipeViewModel recipe)</example>
        public void AddRecipe(RecipeViewModel recipe)
        {
            if(!IsNoRoom())
            {
                // Duplicates are not checked; the same recipe number can be added twice.
                this.room.Recipes.Add(recipe.Recipe.recipeNumber);
            }
        }

        /// <summary>
        /// Removes the room reference from the locations.
        /// </summary>
        public void Unlink(RoomViewModel noRoom)
        {
            // Snapshot first: each assignment removes the number from this room's list, which
            // Locations reads lazily.
            foreach (var locationViewModel in Locations.ToList())
            {
                locationViewModel.Room = noRoom;
            }
        }

        /// <summary>
        /// Decrements any recipes in the list that were deleted.
        /// </summary>
        /// <param name="recipe">Deleted Recipe</param>
        public void RecipeDeleted(RecipeViewModel recipe)
        {
            // The room's own list is changed in place.
            var recipeNumbers = room.Recipes;

            if (recipeNumbers == null)
            {
                return;
            }

            for (int i = 0; i < recipeNumbers.Count; i++)
            {
                // Deleting recipe 3 turns [1, 4, 5] into [1, 3, 4]; an entry equal to 3 is left
                // unchanged here.
                if (recipeNumbers[i] > recipe.Recipe.recipeNumber)
                {
                    recipeNumbers[i]--;
                }
            }
        }

        protected override Dictionary<string, KeyValuePairMutable<bool, Func<string>>> GetValidators()
        {
            // Both validators start in the valid state.
            var validators = new Dictionary<string, KeyValuePairMutable<bool, Func<string>>>
            {
                { "Name", new KeyValuePairMutable<bool, Func<string>>(true, NameValidator) },
                { "ViewIsValid", new KeyValuePairMutable<bool, Func<string>>(true, ViewValidator) }
            };

            return validators;
        }

        protected string NameValidator()
        {
            var errorMessage = string.Empty;

            if (string.IsNullOrEmpty(this.Name))
            {
                errorMessage = "Room name is required.";
            }
            else if (this.Name == "New Room")
            {
                errorMessage = "The room name \"" + this.Name + "\" is invalid.";
            }
            return errorMessage;
        }
    }
}
