/*
 * Defines the three room status names as lowercase, hyphenated string constants.
 */
namespace QuaveTix.CleanRoomStandards
{
	public static class RoomStatus
	{
		public const string AsBuilt     = @"as-built";
		public const string AtRest      = @"at-rest";
		public const string InOperation = @"in-operation";
	}
}
