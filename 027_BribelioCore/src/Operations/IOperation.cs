/*
 * A named operation whose Execute returns an IExecutionStatus for the run. LastExecution exposes a
 * status object, alongside two flags that report whether the operation is executing.
 */
#region Using Directives

using System;
using Bribelio.Core.Multitasking;

#endregion

namespace Bribelio.Core.Operations
{
	public interface IOperation
	{
		#region Instance Properties

		String Name
		{
			get;
		}

		#endregion

		#region Public Methods

		IExecutionStatus Execute();
		
		#endregion
		
		#region Logical Properties
		
		Boolean IsExecuting
		{
			get;
		}
		
		Boolean IsNotExecuting
		{
			get;
		}
		
		#endregion
		
		#region Object Properties
		
		IExecutionStatus LastExecution
		{
			get;
		}

		#endregion

	}
}
