/*
 * A parameterless, void-returning delegate for accepted transaction requests.
 */
namespace Bribelio.Core.Transactions
{
	public delegate void TransactionRequestAcceptedHandler();
}
