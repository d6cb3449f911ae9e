namespace Bribelio.Core
{
	/// <summary>
	/// Sets the order of bytes in multi-byte values.
	/// </summary>
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId="Endianness")]
	public enum Endianness
	{
		/// <summary>Big Endian, most significant bytes first.</summary>
		BigEndian = 0,

		/// <summary>Little Endian, least significant bytes first.</summary>
		LittleEndian = 1
	}
}
