namespace Bribelio.Instrumentation
{
	/// <summary>
	/// Specifies packet error conditions.
	/// </summary>
	public enum PacketError
	{
		/// <summary>
		/// No error was detected.
		/// </summary>
		None,

		/// <summary>
		/// Packet is in process of being received and is not complete.
		/// </summary>
		Incomplete,

		/// <summary>
		/// Packet is of an unknown type.
		/// </summary>
		Unknown,

		/// <summary>
		/// Packet is of a known type, but could not be processed.
		/// </summary>
		Invalid,

		/// <summary>
		/// Packet contains data mismatches and was possibly altered (length, check sum failures, etc).
		/// </summary>
		Corrupted
	}
}
