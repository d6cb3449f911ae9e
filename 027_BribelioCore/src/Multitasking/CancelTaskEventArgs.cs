/*
 * Event data pairing a required Task with the settable Cancel flag inherited from CancelEventArgs;
 * a null task throws.
 */
using System;
using System.ComponentModel;

namespace Bribelio.Core.Multitasking
{
  public class CancelTaskEventArgs : CancelEventArgs
  {
    public CancelTaskEventArgs(Task task)
    {
      if (task == null)
      {
        throw new ArgumentNullException("task");
      }
      m_task = task;
    }

    public Task Task
    {
      get { return m_task; }
    }

    private Task m_task;
  }
}
