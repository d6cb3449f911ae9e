using System;
using System.Collections.Generic;
using System.Linq;
using ApexZDriver.v101.Concretes;
using QuaveTix.Helpers;

namespace QuaveTix.ViewModels.Rooms
{
    /// <summary>
    /// Wraps one Recipe. The room a recipe belongs to is kept by the room (its list of recipe
    /// numbers), so SelectedRoom moves the number between rooms.
    /// </summary>
    public class RecipeViewModel : ValidationViewModel
    {
        private readonly IApexZViewModel owner;
        private readonly Recipe recipe;
        private RoomViewModel selectedRoom;

        /// <summary>
        /// findRoom false is for a recipe made here: it starts in NO ROOM rather than in a room
        /// whose list may still hold its number.
        /// </summary>
        public RecipeViewModel(IApexZViewModel owner, Recipe recipe, bool findRoom = true)
        {
            this.owner = owner;
            this.recipe = recipe;

            var rooms = owner.Rooms;
            if (rooms != null)
            {
                this.selectedRoom = (findRoom
                    ? rooms.Items.FirstOrDefault(r => !r.IsNoRoom() && r.Room.Recipes != null && r.Room.Recipes.Contains(recipe.recipeNumber))
                    : null) ?? rooms.NoRoom;
            }
        }

        public Recipe Recipe
        {
            get { return this.recipe; }
        }

        public string Name
        {
            get { return this.recipe.name; }

            set
            {
                if (string.Equals(this.Name, value, StringComparison.Ordinal))
                {
                    return;
                }

                this.recipe.name = value;

                this.OnPropertyChanged("Name");
            }
        }

        /// <summary>
        /// The channel sizes of the instrument (or file) the recipe belongs to.
        /// </summary>
        public IList<string> ChannelLabels => this.owner.Calibration?.ChannelParam?.ChannelLabels;

        public int RecipeNumber
        {
            get { return this.recipe.recipeNumber; }
        }

        public RoomViewModel SelectedRoom
        {
            get { return this.selectedRoom; }

            set
            {
                if (this.selectedRoom == value)
                {
                    return;
                }

                // The old room drops the number before the new room takes it.
                this.selectedRoom?.RemoveRecipe(this);
                this.selectedRoom = value;
                this.selectedRoom?.AddRecipe(this);

                this.OnPropertyChanged("SelectedRoom");
            }
        }

        public void MoveToNoRoom(RoomViewModel noRoom)
        {
            this.SelectedRoom = noRoom;
        }

        /// <summary>
        /// Recipes above the deleted one move down a number, as the rooms' lists do.
        /// </summary>
        public void RecipeDeleted(RecipeViewModel deleted)
        {
            if (this.recipe.recipeNumber > deleted.Recipe.recipeNumber)
            {
                this.recipe.recipeNumber--;
                this.OnPropertyChanged("RecipeNumber");
            }
        }

        /// <summary>
        /// The rooms were renumbered; a recipe of the removed room is already in NO ROOM.
        /// </summary>
        public void RoomDeleted(RoomViewModel room)
        {
            if (this.selectedRoom == room)
            {
                this.MoveToNoRoom(this.owner.Rooms.NoRoom);
            }

            this.OnPropertyChanged("SelectedRoom");
        }

        protected string NameValidator()
        {
            if (string.IsNullOrEmpty(this.Name))
            {
                return "Recipe name is required.";
            }

            return this.Name == "New Recipe" ? "The recipe name \"" + this.Name + "\" is invalid." : string.Empty;
        }

        protected override Dictionary<string, KeyValuePairMutable<bool, Func<string>>> GetValidators()
        {
            return new Dictionary<string, KeyValuePairMutable<bool, Func<string>>>
            {
                { "Name", new KeyValuePairMutable<bool, Func<string>>(true, NameValidator) },
                { "ViewIsValid", new KeyValuePairMutable<bool, Func<string>>(true, ViewValidator) }
            };
        }
    }
}
