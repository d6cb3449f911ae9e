using Bribelio.Core;

namespace Bribelio.Instrumentation
{
	public class AsyncTcpPortConnection : TcpPortConnection
	{
		/// <summary>
		/// true is passed to the base constructor.
		/// </summary>
		public AsyncTcpPortConnection()
			: base(true)
		{
		}
		
		/// <summary>
		/// Re-exposes the base polling method as public with 'new'.
		/// </summary>
		public new void PollExecutionUntilEnded()
		{
			base.PollExecutionUntilEnded();
		}

		public new void PollExecution()
		{
			base.PollExecution();
		}
	} // End of the AsyncTcpPortConnection class
} // End of the Bribelio.Instrumentation namespace
