/*
 * A disposable execution status that also exposes a Status object and a settable Tag object.
 */
#region Using Directives

using System;
using Bribelio.Core.Multitasking;

#endregion

namespace Bribelio.Core.Operations
{
	public interface IExecutionScope: IExecutionStatus, IDisposable
	{
		#region Instance Properties
		
		IExecutionStatus Status
		{
			get;
		}
		
		Object Tag
		{
			get;
			set;
		}
		
		#endregion

	}
}
