/*
 * Describes one run returned by an operation's Execute: its name, whether it is executing or has
 * ended, its start, end and execution times, its OperationResult and result type, and an Ended
 * event.
 */
#region Using Directives

using System;
using Bribelio.Core.Multitasking;

#endregion

namespace Bribelio.Core.Operations
{
	public interface IExecutionStatus
	{
		#region Public Events
		
		event EventHandler<EventArgs> Ended;
		
		#endregion
		
		#region Instance Properties
		
		String Name
		{
			get;
		}
		
		Boolean IsExecuting
		{
			get;
		}
		
		Boolean HasEnded
		{
			get;
		}
		
		DateTime StartTime
		{
			get;
		}
		
		DateTime EndTime
		{
			get;
		}
		
		TimeSpan ExecutionTime
		{
			get;
		}
		
		OperationResult Result
		{
			get;
		}
		
		Type ResultType
		{
			get;
		}
		
		#endregion
		
	}
}
