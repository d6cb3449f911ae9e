using System;
using Bribelio.Core.Multitasking;

namespace Bribelio.Core.Operations
{
  /// <summary>
  /// An instant operation that simply waits <see cref="DelayOperation.DelayTime">DelayTime</see>
  /// before returning, without overbounding the .NET thread-pool.
  /// </summary>
  /// 
  /// <threadsafety static="true" instance="false"/>
  /// 
  public class MultitaskedDelayOperation : DelayOperation
  {
    /// <summary>
    /// Creates a new instance of the operation. The internal delay is initially zero.
    /// </summary>
    /// 
    public MultitaskedDelayOperation (string name) : base (name)
    {
      m_task = new Task();

      m_task.RequestingProcessing += m_task_RequestingProcessing;
      m_task.Stopped              += m_task_Stopped;
    }


    #region Overrides

    protected override void OnExecute (ExecutionScope<OperationResult> scope)
    {
      // The deadline is fixed when execution starts, so changing DelayTime afterwards does not
      // affect a running delay.
      EndTimeInTicks = Ticks.Now.Add (DelayTime);
      m_task.Start();
    }

    #endregion


    #region Internal methods

    private void m_task_RequestingProcessing (object sender, EventArgs e)
    {
      // Checked only when the task is processed, so the actual delay is at least DelayTime and may
      // overrun by the gap between processing passes.
      if (Ticks.Now.CompareTo (EndTimeInTicks) >= 0)
      {
        ExecutionScope.Result = OperationResults.Succeeded;
        m_task.RequestStop();
      }
    }


    /// <summary>
    /// The scope ends only once the task has stopped, not when the deadline passes, so Ended fires
    /// after the task is gone.
    /// </summary>
    private void m_task_Stopped (object sender, EventArgs e)
    {
      this.ExecutionScope.Dispose();
    }
    #endregion


    #region Data members

    private Task m_task;
    #endregion

  }  // MultitaskedDelayOperation
}  // Bribelio.Core.Operations
