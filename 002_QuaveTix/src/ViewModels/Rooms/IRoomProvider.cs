/*
 * Exposes rooms as an ObservableCollection, plus a separate NoRoom entry.
 */
using System.Collections.ObjectModel;

namespace QuaveTix.ViewModels.Rooms
{
	public interface IRoomProvider
	{
		ObservableCollection<RoomViewModel> Items { get; }

		RoomViewModel NoRoom { get; }
	}
}
