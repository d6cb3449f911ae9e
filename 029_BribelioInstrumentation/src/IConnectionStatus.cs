namespace Bribelio.Instrumentation
{
	/// <summary>
	/// Represents an interface for receiving current connection status.
	/// </summary>
	public interface IConnectionStatus
	{
		/// <summary>
		/// Gets the current connection state.
		/// </summary>
		ConnectionState ConnectionState { get; }

		/// <summary>
		/// Gets a value indicating whether the connection is open.
		/// </summary>
		bool IsConnectionOpen { get; }

		/// <summary>
		/// Gets a value indicating whether the connection is closed.
		/// </summary>
		bool IsConnectionClosed { get; }

		/// <summary>
		/// Gets a value indicating whether the connection has been broken.
		/// </summary>
		bool IsConnectionBroken { get; }

		/// <summary>
		/// Gets a message describing the current status of the connection..
		/// </summary>
		string StatusMessage { get; }
	}
}
