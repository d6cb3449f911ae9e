/*
 * An operation whose execution blocks the calling thread for a set span, one second by default,
 * and then reports success. OnExecute stamps the end time as the current Ticks plus DelayTime and
 * polls every 10 milliseconds until Ticks.Now reaches it. The using block disposes the scope once
 * the result is set.
 */
using System;
using System.Threading;
using Bribelio.Core.Multitasking;

namespace Bribelio.Core.Operations
{
  public class DelayOperation : Operation<OperationResult>
  {
    public DelayOperation(string name) : base(name)
    {
      m_delayTime = new TimeSpan(0, 0, 1);
      // Before any run, EndTime reads the construction time.
      m_endTime = Ticks.Now;
    }

    public TimeSpan DelayTime
    {
      get { return m_delayTime; }
      set
      {
        // Changes are refused while a run is in progress, and values must lie within 1 millisecond
        // to 1 day inclusive.
        if (IsExecuting)
        {
          throw new InvalidOperationException("You cannot change DelayTime while the operation is in the middle of execution.");
        }
        if (value.CompareTo(MinDelayTime) < 0 || value.CompareTo(MaxDelayTime) > 0)
        {
          throw new ArgumentOutOfRangeException("value");
        }
        m_delayTime = value;
      }
    }

    public DateTime EndTime
    {
      get { return m_endTime.ToDateTime(); }
    }

    public Ticks EndTimeInTicks
    {
      get { return m_endTime; }
      protected set { m_endTime = value; }
    }

    protected override void OnExecute(ExecutionScope<OperationResult> scope)
    {
      using (scope)
      {
        // The end time is reset on each run, so EndTime reflects the latest execution.
        m_endTime = Ticks.Now.Add(m_delayTime);
        while (Ticks.Now.CompareTo(m_endTime) < 0)
        {
          Thread.Sleep(10);
        }
        scope.Result = OperationResults.Succeeded;
      }
    }

    public static readonly TimeSpan MaxDelayTime = new TimeSpan(1, 0, 0, 0);
    public static readonly TimeSpan MinDelayTime = new TimeSpan(0, 0, 0, 0, 1);

    private TimeSpan m_delayTime;
    private Ticks m_endTime;
  }
}
