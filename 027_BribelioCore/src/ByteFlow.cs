namespace Bribelio.Core
{
	/// <summary>
	/// Sets the direction in which bits are read within a byte.
	/// </summary>
	public enum ByteFlow
	{
		/// <summary>Flow of bits is going from right to left.</summary>
		RightToLeft = 0,

		/// <summary>Flow of bits is going from left to right.</summary>
		LeftToRight = 1
	}
}
