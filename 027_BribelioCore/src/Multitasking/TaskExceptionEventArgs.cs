/*
 * Adds the Exception involved to the task event data; both the task and the exception are
 * required, and Cancel is inherited.
 */
using System;

namespace Bribelio.Core.Multitasking
{
  public class TaskExceptionEventArgs : CancelTaskEventArgs
  {
    public TaskExceptionEventArgs(Task task, Exception exception) : base(task)
    {
      if (exception == null)
      {
        throw new ArgumentNullException("exception");
      }
      m_exception = exception;
    }

    public Exception Exception
    {
      get { return m_exception; }
    }

    private Exception m_exception;
  }
}
