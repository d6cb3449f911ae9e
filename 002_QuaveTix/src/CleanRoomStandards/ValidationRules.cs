namespace QuaveTix.CleanRoomStandards
{
	/// <summary>
	/// The same rule can be reported either as an error or as a warning, depending on which
	/// dictionary it lands in.
	/// </summary>
	public enum ValidationRules
	{
		/// <summary>
		/// Used for ISO validation but might also be used to define custom warning limit behavior
		/// </summary>
		SampleTimeOutOfRange,
		/// <summary>
		/// Used for GMP or Fed Std 209 validation but might also be used to define custom warning limit behavior
		/// </summary>
		LocationCount,
		/// <summary>
		/// Used for GMP or Fed Std 209 validation but might also be used to define custom warning limit behavior
		/// </summary>
		NotAllChannelsEnable
	}
}
