using System;
using Bribelio.Core.Operations;

namespace Bribelio.Instrumentation
{
	/// <summary>
	/// Represents an operation that opens a communications connection.
	/// </summary>
	public class OpenConnectionOperation : BaseCommunicationsConnectionOperation<OperationResult>
	{
		/// <summary>
		/// Initializes an instance of the OpenConnectionOperation class.
		/// </summary>
		///
		/// <param name="name">
		/// The name of the operation.
		/// </param>
		public OpenConnectionOperation( string name ) : base( name )
		{
			return;
		}

		#region Protected Methods

		/// <inheritdoc/>
		protected override void OnExecute( ExecutionScope<OperationResult> scope )
		{
			// A null connection is reported as a misuse of the operation rather than as a failed
			// result.
			if ( this.Connection == null )
			{
				throw new InvalidOperationException( "Cannot execute this operation until its Connection property has been assigned." );
			}

			// The relay forwards the status of the connection's own open operation to this scope,
			// so this operation completes when the open does.
			ExecutionStatusRelay<OperationResult> relay = new ExecutionStatusRelay<OperationResult>( scope );
			relay.Source = this.Connection.Open();
		}

		#endregion
	}
}
