namespace Bribelio.Instrumentation
{
	/// <summary>
	/// Specifies communications error conditions.
	/// </summary>
	public enum CommunicationsError
	{
		/// <summary>
		/// No error detected.
		/// </summary>
		None,

		/// <summary>
		/// Remote connection is down.
		/// </summary>
		ConnectionDown,

		/// <summary>
		/// Remote connection is busy.
		/// </summary>
		ConnectionBusy,

		/// <summary>
		/// Remote device has not responded within specified timeout period.
		/// </summary>
		TimedOut,

		/// <summary>
		/// Bad input has been received.
		/// </summary>
		BadInputReceived
	}
}
