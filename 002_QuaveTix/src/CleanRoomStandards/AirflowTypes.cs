/*
 * Defines the two airflow type names as lowercase string constants.
 */
namespace QuaveTix.CleanRoomStandards
{
	public static class AirFlowTypes
	{
		public const string UniDirectional    = @"unidirectional";
		public const string NonUnidirectional = @"non-unidirectional";
	}
}
