namespace Bribelio.Instrumentation
{
	/// <summary>
	/// Represents the connection status.
	/// </summary>
	public enum ConnectionState
	{
		/// <summary>
		/// The connection is being opened.
		/// </summary>
		Opening,

		/// <summary>
		/// The connection is open.
		/// </summary>
		Open,

		/// <summary>
		/// The connection is being closed.
		/// </summary>
		Closing,

		/// <summary>
		/// The connection is closed.
		/// </summary>
		Closed,

		/// <summary>
		/// The connection was lost or failed.
		/// </summary>
		Broken
	}
}
