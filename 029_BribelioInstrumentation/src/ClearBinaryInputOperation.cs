using System;

using Bribelio.Core;
using Bribelio.Core.Operations;

namespace Bribelio.Instrumentation {
  /// <summary>
  /// Operation that executes asynchronously to clear all received bytes the <see cref="Connection"/>.
  /// Associated processors will detect this as a no-input condition and respond accordingly.
  /// </summary>
  public class ClearBinaryInputOperation : BaseBinaryCommunicationsConnectionOperation<OperationResult> {
    /// <summary>
    /// Initializes a new instance.
    /// </summary>
    /// <param name="name">The name of the instance.</param>
    public ClearBinaryInputOperation(String name) : base(name) {
    }

    /// <summary>
    /// Called to clear the buffer.
    /// </summary>
    /// <param name="scope">Scope encapsulating the execution of the operation, which contains the
    /// relevant operation context information. Upon completion of this method, the appropriate
    /// completion method on the <paramref name="scope"/> (e.g. <see cref="ExecutionScope{TProgress,TResult}.Complete()"/>) must always be called.</param>
    protected override void OnExecute(ExecutionScope<OperationResult> scope) {
      // This check also fires when the connection set through the base property is not binary,
      // since that reads as null.
      if (this.Connection == null) {
        throw new InvalidOperationException("Cannot execute this operation until its Connection property has been assigned.");
      }

      // The relay completes the scope when ClearInput finishes, so the scope is not completed
      // here, which would end the operation too early.
      ExecutionStatusRelay<OperationResult> relay = new ExecutionStatusRelay<OperationResult>(scope);
      relay.Source = this.Connection.ClearInput();
    }
  }
}
