/*
 * OnExecute picks between the connection's ReceiveInput and ReceiveInputUsing, depending on
 * whether InputHandler is set. It then gives the operation the connection returns to an
 * ExecutionStatusRelay built on this operation's scope.
 */
using System;
using Bribelio.Core;
using Bribelio.Core.Operations;

namespace Bribelio.Instrumentation
{
  /// <summary>
  /// Receives input through the <see cref="BaseBinaryCommunicationsConnectionOperation{TResult}.Connection"/>
  /// using InputHandler, or a single chunk of input when no handler is set.
  /// </summary>
  public class ReceiveBinaryInputOperation : BaseBinaryCommunicationsConnectionOperation<ReceiveBinaryInputResult>
  {
    public ReceiveBinaryInputOperation(string name)
      : base(name)
    {
      m_inputHandler = null;
    }

    public ProcessBinaryInputHandler InputHandler
    {
      get { return m_inputHandler; }
      set
      {
        // The handler can only be swapped between runs; null is allowed and selects ReceiveInput.
        if (IsExecuting) throw new InvalidOperationException("You cannot change InputHandler while the operation is in the middle of execution.");
        m_inputHandler = value;
      }
    }

    protected override void OnExecute(ExecutionScope<ReceiveBinaryInputResult> scope)
    {
      // Connection is checked only here, so an operation created without one fails when it runs,
      // not when it is built.
      if (Connection == null) throw new InvalidOperationException("Cannot execute this operation until its Connection property has been assigned.");

      // The received data and the ReceiveBinaryInputResult come from the connection's operation
      // set as Source, not from this class.
      var relay = new ExecutionStatusRelay<ReceiveBinaryInputResult>(scope);
      if (m_inputHandler == null)
      {
        relay.Source = Connection.ReceiveInput();
      }
      else
      {
        relay.Source = Connection.ReceiveInputUsing(m_inputHandler);
      }
    }

    ProcessBinaryInputHandler m_inputHandler;
  }
}
