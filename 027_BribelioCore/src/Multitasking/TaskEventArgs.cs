using System;

namespace Bribelio.Core.Multitasking
{
  /// <summary>
  /// Event data naming the task concerned.
  /// </summary>
  public class TaskEventArgs : EventArgs
  {
    public TaskEventArgs(Task task)
    {
      m_task = task;
    }

    public Task Task
    {
      get { return m_task; }
    }

    private Task m_task;
  }
}
