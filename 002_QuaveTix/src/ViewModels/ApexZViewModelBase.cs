/*
 * Holds the editable state of one instrument configuration for binding: recipes, rooms, locations,
 * users, settings, calibration and validation. It keeps these consistent as items are added or
 * removed. Each property setter raises PropertyChanged only when the value changes, comparing
 * strings ordinally and other values with Equals. Derived classes supply loading, calibration and
 * saving; Initialize loads once behind the IsInitiated guard, which DiscardChanges clears to force
 * a reload. Deleting a recipe or room first detaches what depends on it, then notifies the
 * remaining recipes, locations and rooms so references and numbers stay in step, and GetConfig
 * packs the current state back into an InstrumentConfig.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading.Tasks;
using ApexZDriver.Communication;
using ApexZDriver.v101.Concretes;
using QuaveTix.ViewModels.Locations;
using QuaveTix.ViewModels.Rooms;
using QuaveTix.ViewModels.Users;

namespace QuaveTix.ViewModels
{
    /// <summary>
    /// Error reporting and ViewIsValid come from ValidationViewModel, so concrete subclasses must
    /// also supply GetValidators besides the abstract members declared here.
    /// </summary>
    public abstract class ApexZViewModelBase : ValidationViewModel, IApexZViewModel
    {
        public string LoggedInUser
        {
            get => loggedInUser;
            set
            {
                if (string.Equals(this.loggedInUser, value, StringComparison.Ordinal)) return;
                this.loggedInUser = value;
                this.OnPropertyChanged(nameof(this.LoggedInUser));
            }
        }

        public Calibration Calibration
        {
            get => this.calibration;
            protected set
            {
                if (Equals(this.calibration, value)) return;
                this.calibration = value;
                this.OnPropertyChanged(nameof(this.Calibration));
            }
        }

        public LocationsViewModel Locations
        {
            get => this.locations;
            protected set
            {
                if (Equals(this.locations, value)) return;
                this.locations = value;
                this.OnPropertyChanged(nameof(this.Locations));
            }
        }

        public ObservableCollection<RecipeViewModel> Recipes
        {
            get => this.recipes;
            protected set
            {
                if (Equals(this.recipes, value)) return;
                this.recipes = value;
                this.OnPropertyChanged(nameof(this.Recipes));
            }
        }

        public RoomsViewModel Rooms
        {
            get => this.rooms;
            protected set
            {
                if (Equals(this.rooms, value)) return;
                this.rooms = value;
                this.OnPropertyChanged(nameof(this.Rooms));
            }
        }

        public InstrumentSettings Settings
        {
            get => this.settings;
            set
            {
                if (Equals(this.settings, value)) return;
                this.settings = value;
                this.OnPropertyChanged(nameof(this.Settings));
            }
        }

        public string Type
        {
            get => this.type;
            protected set
            {
                if (string.Equals(this.type, value, StringComparison.Ordinal)) return;
                this.type = value;
                this.OnPropertyChanged(nameof(this.Type));
            }
        }

        public bool UnsavedChanges
        {
            get => this.unsavedChanges;
            protected set
            {
                if (this.unsavedChanges == value) return;
                this.unsavedChanges = value;
                this.OnPropertyChanged(nameof(this.UnsavedChanges));
            }
        }

        public ObservableCollection<IUserViewModel> Users
        {
            get => this.users;
            protected set
            {
                if (Equals(this.users, value)) return;
                this.users = value;
                this.OnPropertyChanged(nameof(this.Users));
            }
        }

        public Validation Validation
        {
            get => this.validation;
            protected set
            {
                if (Equals(this.validation, value)) return;
                this.validation = value;
                this.OnPropertyChanged(nameof(this.Validation));
            }
        }

        /// <summary>
        /// Initialize sets this only when LoadData reported success; while it is true, further
        /// Initialize calls return true without reloading anything.
        /// </summary>
        protected bool IsInitiated;
        protected RecipeViewModel SelectedRecipe;

        private string loggedInUser;
        private Calibration calibration;
        private LocationsViewModel locations;
        private ObservableCollection<RecipeViewModel> recipes;
        private RoomsViewModel rooms;
        private InstrumentSettings settings;
        private string type;
        private bool unsavedChanges;
        private ObservableCollection<IUserViewModel> users;
        private Validation validation;

        public abstract Task<bool> Close();

        public RecipeViewModel CreateRecipe(string newName)
        {
            // Numbers continue after the highest existing one without filling gaps: with recipes
            // numbered 1, 2 and 5 the new one gets 6, and an empty list starts at 1.
            var recipeNumber = this.Recipes.Any() ? this.Recipes.Max(r => r.Recipe.recipeNumber) + 1 : 1;
            var recipe = Recipe.CreateNewEmptyRecipe(newName, recipeNumber);

            // The new view model is appended to Recipes, so it shows up in bound lists at once and
            // is included by GetConfig.
            var vm = new RecipeViewModel(this, recipe, false);
            this.Recipes.Add(vm);
            return vm;
        }

        /// <summary>
        /// Null when no location is left in NO ROOM or the room limit is reached; otherwise the
        /// room is numbered, takes the first free location and is added.
        /// </summary>
        public Room CreateRoom(string name)
        {
            var newRoom = this.Rooms.CreateRoom();
            if (newRoom == null) return null;
            newRoom.Name = name;
            return this.Rooms.InsertRoom(newRoom)?.Room;
        }

        public QuaveTix.ViewModels.Users.UserViewModel CreateUser(QuaveTix.ViewModels.Users.UserViewModel user)
        {
            // The same instance is added and returned; no check for an existing user with the same
            // number is made here.
            this.Users.Add(user);

            return user;
        }
        
        public bool DeleteRecipe(RecipeViewModel recipe)
        {
            // Its room drops the number first, so the rooms' renumbering below cannot leave a
            // stale entry that now names the next recipe.
            recipe.MoveToNoRoom(this.Rooms.NoRoom);
            this.Recipes.Remove(recipe);
            // The deleted recipe has already left Recipes, so this loop only notifies the recipes
            // that remain.
            foreach (var recip in this.Recipes)
            {
                recip.RecipeDeleted(recipe);
            }
            // Rooms are notified last, after every remaining recipe has reacted to the deletion.
            this.Rooms.RecipeDeleted(recipe);
            return true;
        }

        public bool DeleteUser(QuaveTix.ViewModels.Users.UserViewModel user)
        {
            // Returns true even when the user was not in the list and nothing was removed.
            this.Users.Remove(user);
            return true;
        }

        public async Task<bool> DiscardChanges()
        {
            // With the flag cleared, Initialize skips its early return and runs LoadData and
            // GetCalibration again instead of returning at once.
            this.IsInitiated = false;
            return await this.Initialize();
        }

        public InstrumentConfig GetConfig()
        {
            // Recipes go into the config in their current list order.
            var recipes = this.Recipes.Select(r => r.Recipe).ToList();

            // Only entries whose runtime type is UserViewModel contribute a User; any other
            // IUserViewModel implementation in Users is left out of the config.
            var config = new InstrumentConfig
            {
                Recipes = recipes,
                Rooms = this.Rooms.GetRooms(),
                Users = this.Users.Where(u => u is QuaveTix.ViewModels.Users.UserViewModel).Select(u => ((QuaveTix.ViewModels.Users.UserViewModel)u).User).ToList(),
                Locations = this.Locations.GetLocations(),
                // Without the settings an uploaded file can never be taken whole by an instrument.
                Settings = this.Settings,
                Validation = this.Validation
            };
            return config;
        }

        public virtual async Task<bool> Initialize()
        {
            var loaded = false;
            // Already loaded: return at once without touching data or calibration.
            if (this.IsInitiated) return true;
            try
            {
                // Calibration is fetched even when LoadData returns false; IsInitiated then stays
                // false below, so the next call loads again.
                loaded = await this.LoadData();
                this.Calibration = await this.GetCalibration();
                // Set to true whenever loading and calibration complete without an exception.
                this.UnsavedChanges = true;
            }
            catch (Exception e)
            {
                // Any exception from loading or calibration is written to the console and reported
                // as false; IsInitiated stays false, so a later call retries.
                Console.WriteLine(e.Message);
                return false;
            }

            this.IsInitiated = loaded;
            return this.IsInitiated;
        }

        public async Task<bool> SaveChanges()
        {
            // Delegates entirely to the subclass's SaveData; UnsavedChanges is not touched here.
            return await this.SaveData();
        }
      
        public bool UpdateUser(QuaveTix.ViewModels.Users.UserViewModel updatedUser)
        {
            // Matching is by UserNumber, and the updated instance takes the original's position.
            // If no user has that number, FirstOrDefault gives null, IndexOf returns -1 and
            // nothing changes, yet true is still returned.
            var originalUser = this.Users.FirstOrDefault(u => u.UserNumber == updatedUser.UserNumber);
            var originalIndex = this.Users.IndexOf(originalUser);

            if (originalIndex != -1)
                this.Users[originalIndex] = updatedUser;

            return true;
        }

        public void RemoveRoom(QuaveTix.ViewModels.Rooms.RoomViewModel room)
        {
            // Recipes in this room move to NoRoom before the room is removed, so none is left
            // assigned to a room that no longer exists.
            foreach (var recip in this.Recipes)
            {
                if (recip.SelectedRoom == room)
                {
                    recip.MoveToNoRoom(this.Rooms.NoRoom);
                }
            }

            this.Rooms.Remove(room);

            // Closes the numbering gap: with rooms 1 to 4 and room 2 removed, rooms 3 and 4 become
            // 2 and 3. The removed room has already left Items, so its own number is unchanged.
            foreach (var r in this.Rooms.Items.Where(r => r.RoomNumber > room.RoomNumber))
            {
                r.RoomNumber--;
            }

            // Locations and then recipes learn of the deletion only after renumbering, and Rebuild
            // runs last, once every dependent has been updated.
            foreach (var loc in this.Locations.Items)
            {
                loc.RoomDeleted(room);
            }

            foreach (var recipeViewModel in this.Recipes)
            {
                recipeViewModel.RoomDeleted(room);
            }

            this.Rooms.Rebuild();
        }
        protected abstract Task<bool> DiscardData();

        protected abstract Task<Calibration> GetCalibration();

        protected abstract Task<bool> LoadData();

        protected abstract Task<InstrumentConfigResults> SaveConfig();

        protected abstract Task<bool> SaveData();
    }
}
