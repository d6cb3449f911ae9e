namespace Bribelio.Instrumentation
{
	/// <summary>
	/// Represents an interface for receiving current communications status.
	/// </summary>
	public interface ICommunicationsStatus : IConnectionStatus
	{
		/// <summary>
		/// Gets the current communication state of the connection.
		/// </summary>
		CommunicationsState CommunicationsState { get; }

		/// <summary>
		/// Gets a value indicating whether the connection is communicating.
		/// </summary>
		bool IsCommunicating { get; }
	}
}
