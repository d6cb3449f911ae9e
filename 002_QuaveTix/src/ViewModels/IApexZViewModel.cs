/*
 * Describes the main instrument view model, which raises property change notifications. It exposes
 * users, recipes, rooms, locations, settings and calibration, and offers create, update and delete
 * methods for them. Initialize, SaveChanges, DiscardChanges and Close run asynchronously and
 * report success as a bool.
 */
using QuaveTix.ViewModels.Locations;
using QuaveTix.ViewModels.Rooms;
using QuaveTix.ViewModels.Users;

using ApexZDriver.v101.Concretes;

using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Threading.Tasks;

namespace QuaveTix.ViewModels
{
	public interface IApexZViewModel : INotifyPropertyChanged
	{
		            string                            LoggedInUser  { get; set; }
		        Calibration                           Calibration   { get; }
		LocationsViewModel                            Locations     { get; }
		ObservableCollection<RecipeViewModel>         Recipes       { get; }
		RoomsViewModel                                Rooms         { get; }
		InstrumentSettings                            Settings      { get; }
		bool                                          UnsavedChanges { get; }
		ObservableCollection<IUserViewModel> Users { get; }

		Task<bool> Close();

		RecipeViewModel   CreateRecipe(string newName);
		Room              CreateRoom(string name);
		/// <summary>
		/// CreateUser and UpdateUser take the concrete UserViewModel, while Users holds
		/// IUserViewModel entries.
		/// </summary>
		UserViewModel     CreateUser(UserViewModel user);
		bool              DeleteRecipe(RecipeViewModel recipe);
		bool              DeleteUser(UserViewModel user);
		Task<bool> DiscardChanges();
		InstrumentConfig  GetConfig();
		Task<bool>        Initialize();
		Task<bool>        SaveChanges();
		bool              UpdateUser(UserViewModel updatedUser);
		/// <summary>
		/// RemoveRoom returns nothing, unlike DeleteRecipe and DeleteUser, which return a bool.
		/// </summary>
		void RemoveRoom(Rooms.RoomViewModel room);
	}
}
