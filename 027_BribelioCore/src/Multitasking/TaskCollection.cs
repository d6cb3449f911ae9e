using System;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;

namespace Bribelio.Core.Multitasking
{
  /// <summary>
  /// A list of tasks; Clone copies the list, not the tasks, so a snapshot can be enumerated while
  /// tasks leave the original.
  /// </summary>
  [SuppressMessage("Microsoft.Naming", "CA1710:IdentifiersShouldHaveCorrectSuffix")]
  public class TaskCollection : Collection<Task>, ICloneable
  {
    public TaskCollection()
    {
    }

    public object Clone()
    {
      TaskCollection tasks = new TaskCollection();
      foreach (Task task in this)
      {
        tasks.Add(task);
      }
      return tasks;
    }
  }
}
