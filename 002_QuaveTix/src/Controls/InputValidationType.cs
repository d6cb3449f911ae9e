/*
 * Lists the kinds of user-entered text that validation can tell apart.
 */
namespace QuaveTix.Controls
{
	public enum InputValidationType
	{
		Username,
		FirstName,
		LastName,
		LocationName,
		Password,
		RoomName,
		RecipeName
	}
}
