/*
 * Delegate shapes for an operation body that returns its OperationResult, untyped or typed.
 */
namespace Bribelio.Core.Operations
{
	public delegate OperationResult ExecuteOperationHandler();
	public delegate TResult ExecuteOperationHandler<TResult>()
		where TResult : OperationResult, new();
}
