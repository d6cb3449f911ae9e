/*
 * Runs clear, send and receive as one OperationSequence over a shared connection and turns the
 * sequence's end into a single receive result. OnExecute only copies the connection into the three
 * steps and starts the sequence. The result is set later in the Ended handler, which also disposes
 * the scope.
 */
using System;
using Bribelio.Core;
using Bribelio.Core.Operations;

namespace Bribelio.Instrumentation
{
  public class SendAndReceiveBinaryOperation : BaseBinaryCommunicationsConnectionOperation<ReceiveBinaryInputResult>
  {
    public SendAndReceiveBinaryOperation(string name)
      : base(name)
    {
      m_clearOperation = new ClearBinaryInputOperation("Clear Input Buffer");
      m_sendOperation = new SendBinaryOperation("Send");
      m_receiveOperation = new ReceiveBinaryInputOperation("Receive Input");
      m_operationSequence = new OperationSequence(name);
      m_operationSequence.Sequence.Add(m_clearOperation);
      m_operationSequence.Sequence.Add(m_sendOperation);
      m_operationSequence.Sequence.Add(m_receiveOperation);

      // Subscribed once here, so each execution of the sequence reports through the same handler.
      m_operationSequence.Ended += m_operationSequence_Ended;
    }

    public ImmutableByteBuffer BytesToSend
    {
      get { return m_sendOperation.BytesToSend; }
      set { m_sendOperation.BytesToSend = value; }
    }

    public ProcessBinaryInputHandler InputHandler
    {
      get { return m_receiveOperation.InputHandler; }
      set { m_receiveOperation.InputHandler = value; }
    }

    protected override void OnExecute(ExecutionScope<ReceiveBinaryInputResult> scope)
    {
      if (Connection == null) throw new InvalidOperationException("Cannot execute this operation until its Connection property has been assigned.");

      // Copied on every execution, so changing Connection between runs takes effect on the next
      // run.
      m_clearOperation.Connection = Connection;
      m_sendOperation.Connection = Connection;
      m_receiveOperation.Connection = Connection;

      m_operationSequence.Execute();
    }

    void m_operationSequence_Ended(object sender, OperationResultEventArgs<OperationResult> e)
    {
      // Checked in step order so the earliest failure wins. A failed clear becomes ConnectionDown
      // with the clear step's message, a failed send keeps its own error, and otherwise the
      // receive step's result is used unchanged.
      if (m_clearOperation.LastExecution.Result.HasFailed)
      {
        ExecutionScope.Result = new ReceiveBinaryInputResult(null, CommunicationsError.ConnectionDown, m_clearOperation.LastExecution.Result.Message);
      }
      else if (m_sendOperation.LastExecution.Result.HasFailed)
      {
        ExecutionScope.Result = new ReceiveBinaryInputResult(null, m_sendOperation.LastExecution.Result.Error, m_sendOperation.LastExecution.Result.Message);
      }
      else
      {
        ExecutionScope.Result = m_receiveOperation.LastExecution.Result;
      }

      ExecutionScope.Dispose();
    }

    ClearBinaryInputOperation m_clearOperation;
    SendBinaryOperation m_sendOperation;
    ReceiveBinaryInputOperation m_receiveOperation;
    OperationSequence m_operationSequence;
  }
}
