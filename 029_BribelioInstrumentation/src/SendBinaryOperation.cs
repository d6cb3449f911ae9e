/*
 * The bytes to send are held as an immutable buffer and can only be replaced between runs. On
 * execution they are turned into an array and passed to the connection's Send, whose operation is
 * relayed through the execution scope.
 */
using System;
using Bribelio.Core;
using Bribelio.Core.Operations;

namespace Bribelio.Instrumentation
{
  /// <summary>
  /// Sends BytesToSend through the <see cref="BaseBinaryCommunicationsConnectionOperation{TResult}.Connection"/>;
  /// the operation ends with the connection's send.
  /// </summary>
  public class SendBinaryOperation : BaseBinaryCommunicationsConnectionOperation<CommunicationsResult>
  {
    public SendBinaryOperation(string name)
      : base(name)
    {
      // BytesToSend starts empty, so a run that never sets it passes a zero-length array to Send.
      m_bytesToSend = ImmutableByteBuffer.Empty;
    }

    public ImmutableByteBuffer BytesToSend
    {
      get { return m_bytesToSend; }
      set
      {
        if (IsExecuting) throw new InvalidOperationException("You cannot change BytesToSend while the operation is in the middle of execution.");
        // Null is rejected so that OnExecute can call ToByteArray without a check;
        // ImmutableByteBuffer.Empty sends nothing.
        if (value == null) throw new ArgumentNullException("value");
        m_bytesToSend = value;
      }
    }

    protected override void OnExecute(ExecutionScope<CommunicationsResult> scope)
    {
      if (Connection == null) throw new InvalidOperationException("Cannot execute this operation until its Connection property has been assigned.");

      var relay = new ExecutionStatusRelay<CommunicationsResult>(scope);
      // The array is taken when the run begins, from whatever BytesToSend held at that moment.
      relay.Source = Connection.Send(m_bytesToSend.ToByteArray());
    }

    ImmutableByteBuffer m_bytesToSend;
  }
}
