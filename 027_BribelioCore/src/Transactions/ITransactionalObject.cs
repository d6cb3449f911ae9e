/*
 * An object that opens named transactions through BeginTransaction, which returns a
 * TransactionScope. It declares events for a transaction starting and ending, reports whether one
 * is executing, and exposes a queue of transaction requests.
 */
#region Using Directives

using System;

#endregion

namespace Bribelio.Core.Transactions
{
	public interface ITransactionalObject
	{
		#region Public Events
		
		event EventHandler<EventArgs> StartedTransaction;
		event EventHandler<EventArgs> EndedTransaction;
		
		#endregion
		
		#region Public Methods
		
		TransactionScope BeginTransaction(String name);
		
		#endregion
		
		#region Logical Properties
		
		Boolean IsExecutingTransaction
		{
			get;
		}

		Boolean IsNotExecutingTransaction
		{
			get;
		}
		
		#endregion
		
		#region Object Properties
		
		TransactionRequestQueue TransactionRequests
		{
			get;
		}

		#endregion

	}
}
