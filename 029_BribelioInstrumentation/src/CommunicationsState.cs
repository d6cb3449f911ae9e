namespace Bribelio.Instrumentation
{
	/// <summary>
	/// Represents the communications state.
	/// </summary>
	public enum CommunicationsState
	{
		/// <summary>
		/// Communications are disabled.
		/// </summary>
		Disabled,

		/// <summary>
		/// Communications are idle.
		/// </summary>
		Idle,

		/// <summary>
		/// Communications are active.
		/// </summary>
		Active
	}
}
