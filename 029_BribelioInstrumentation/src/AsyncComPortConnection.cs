/*
 * Creates a ComPortConnection whose base constructor receives true, and re-exposes the base
 * PollExecution and PollExecutionUntilEnded methods as public members that simply delegate to
 * them.
 */
using System.Diagnostics.CodeAnalysis;
using System.IO.Ports;

namespace Bribelio.Instrumentation
{
  [SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "ComPort")]
  public class AsyncComPortConnection : ComPortConnection
  {
    public AsyncComPortConnection()
      : base(true)
    {
    }

    public void PollExecutionUntilEnded()
    {
      base.PollExecutionUntilEnded();
    }

    public void PollExecution()
    {
      base.PollExecution();
    }
  }
}
