using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace Bribelio.Core.Multitasking
{
  /// <summary>
  ///   Manages the lifetime of all the tasks running in a process.
  /// </summary>
  /// 
  /// <threadsafety static="true" instance="false"/>
  /// 
  public static class TaskManager
  {
    #region EVENTS

    /// <summary>
    /// Raised when a new task starts.
    /// </summary>
    /// 
    public static event EventHandler<TaskEventArgs>         TaskStarted;


    /// <summary>
    /// Raised when a task stops.
    /// </summary>
    /// 
    public static event EventHandler<TaskEventArgs>         TaskStopped;


    /// <summary>
    /// Raised when a task is processed.
    /// </summary>
    /// 
    public static event EventHandler<TaskEventArgs>         TaskProcessed;


    /// <summary>
    /// Raised when an exception occurs while processing a task. If the exception
    /// wasn't handled, it will be rethrown.
    /// </summary>
    /// 
    public static event EventHandler<TaskExceptionEventArgs>  TaskExceptionOccurred;

    #endregion  // EVENTS

    #region PUBLIC INTERFACE

    /// <summary>
    /// Returns the number of running tasks.
    /// </summary>
    /// 
    /// <returns>The number of running tasks.</returns>
    /// 
    public static int RunningTaskCount
    {
      get { return s_tasks.Count; }
    }


    /// <summary>
    /// Returns a collection of running tasks
    /// </summary>
    /// 
    /// <returns>A collection of running tasks.</returns>
    /// 
    public static TaskCollection FetchRunningTasks()
    {
      // A copy is returned so callers can enumerate while tasks stop and remove themselves from
      // the registry.
      return (TaskCollection) s_tasks.Clone();
    }


    /// <summary>
    /// Returns a collection of running tasks that are currently processing.
    /// </summary>
    /// 
    /// <returns>A collection of tasks that are currently processing.</returns>
    /// 
    public static TaskCollection FetchProcessingTasks()
    {
      var processingTasks = new TaskCollection();

      foreach (Task task in s_tasks)
        if (task.IsProcessing)
          processingTasks.Add (task);

      return processingTasks;
    }


    /// <summary>
    /// Returns a collection with all tasks that have the specified name.
    /// </summary>
    /// 
    /// <param name="name">Name identifying the requested tasks.</param>
    /// 
    /// <returns>A collection of tasks sharing the specified name.</returns>
    /// 
    public static TaskCollection FetchTasksNamedAs (string name)
    {
      if (name == null)
        name = string.Empty;

      var tasksNamedAs = new TaskCollection();

      // Names are matched ordinally and case-sensitively; a null name matches only tasks with an
      // empty name.
      foreach (Task task in s_tasks)
        if (task.Name.Equals (name, StringComparison.Ordinal))
          tasksNamedAs.Add (task);

      return tasksNamedAs;
    }


    /// <summary>
    /// Processes all running tasks that are held in the yielding state.
    /// If an exception occurs while processing a task, the 
    /// <see cref="TaskExceptionOccurred"/> event will be raised.
    /// </summary>
    /// 
    /// <remarks>
    /// This method should be called periodically during an application's idle 
    /// time, so that yielding tasks can process themselves.
    /// </remarks>
    /// 
    /// <seealso cref="TaskManager.TaskExceptionOccurred"/>
    /// 
    [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
    public static void ProcessAllTasks()
    {
      // Iterates a snapshot because processing a task may stop it, which removes it from s_tasks
      // during the loop.
      TaskCollection runningTasks = FetchRunningTasks();

      foreach (Task task in runningTasks)
      {
        try
        {
          // Only yielding tasks are processed; tasks in other states are skipped this pass.
          if (task.State == TaskState.Yielding)
            task.RequestProcessing();
        }
        catch (Exception error)
        {
          // An uncancelled exception is rethrown from here, which aborts the pass and leaves the
          // remaining tasks unprocessed.
          OnTaskExceptionOccurred (task, error);
        }
      }
    }


    /// <summary>
    /// Requests all running tasks to stop as soon as possible.
    /// </summary>
    /// 
    /// <seealso cref="Task.IsStopRequested"/>
    /// <seealso cref="TaskManager.RequestStop(Task)"/>
    /// <seealso cref="TaskManager.RequestStop(IEnumerable&lt;Task&gt;)"/> 
    /// 
    public static void RequestStopAllTasks()
    {
      // Uses a snapshot because each stop may remove tasks from the registry.
      RequestStop (FetchRunningTasks());
    }


    /// <summary>
    /// Requests the specified task to stop as soon as possible.
    /// </summary>
    /// 
    /// <remarks>
    /// This method does not raise any exception if the target task is not 
    /// running.
    /// </remarks>
    /// 
    /// <param name="task">The task to stop.</param>
    /// 
    /// <exception cref="ArgumentNullException">
    ///   If <paramref name="task"/> was a null reference.
    /// </exception>
    /// 
    /// <seealso cref="Task.IsStopRequested"/>
    /// <seealso cref="TaskManager.RequestStop(IEnumerable&lt;Task&gt;)"/>
    /// <seealso cref="TaskManager.RequestStopAllTasks()"/>
    /// 
    public static void RequestStop (Task task)
    {
      if (task == null) throw new ArgumentNullException ("task");

      task.RequestStop();
    }


    /// <summary>
    /// Requests all tasks in the specified <see cref="TaskCollection"/> to stop as soon as possible.
    /// </summary>
    /// 
    /// <param name="tasks">The collection of tasks to stop.</param>
    /// 
    /// <exception cref="ArgumentNullException">
    ///   If <paramref name="tasks"/> was a null reference.
    /// </exception>
    /// 
    /// <seealso cref="Task.IsStopRequested"/>
    /// <seealso cref="TaskManager.RequestStop(Task)"/>
    /// <seealso cref="TaskManager.RequestStopAllTasks()"/>
    /// 
    public static void RequestStop (IEnumerable<Task> tasks)
    {
      if (tasks == null) throw new ArgumentNullException ("tasks");

      foreach (Task task in tasks) 
        task.RequestStop();
    }

    #endregion  // PUBLIC INTERFACE

    #region IMPLEMENTATION

    internal static void Add (Task task)
    {
      if (task == null)
        throw new ArgumentNullException ("task");

      // Duplicate registration is ignored so the handlers are never attached twice.
      if (s_tasks.Contains (task))
        return;
      
      s_tasks.Add (task);
      
      task.Started    += OnTaskStarted;
      task.Processed  += OnTaskProcessed;
      task.Stopped    += OnTaskStopped;
    }


    private static void OnTaskStarted (object sender, EventArgs e)
    {
      if (TaskStarted != null)
        TaskStarted (null, new TaskEventArgs (sender as Task));
    }


    private static void OnTaskProcessed (object sender, EventArgs e)
    {
      if (TaskProcessed != null)
        TaskProcessed (null, new TaskEventArgs (sender as Task));      
    }


    private static void OnTaskStopped (object sender, EventArgs e)
    {
      // Removal happens before TaskStopped is raised, so handlers already see the task missing
      // from the running set.
      if (sender == null) throw new ArgumentNullException ("sender");

      Task target = sender as Task;
      s_tasks.Remove (target);

      target.Started    -= OnTaskStarted;
      target.Processed  -= OnTaskProcessed;
      target.Stopped    -= OnTaskStopped;
      
      if (TaskStopped != null)
        TaskStopped (null, new TaskEventArgs (target));
    }


    private static void OnTaskExceptionOccurred (Task task, Exception exception)
    {
      TaskExceptionEventArgs args = new TaskExceptionEventArgs (task, exception);

      if (TaskExceptionOccurred != null)
        TaskExceptionOccurred (null, args);

      // Handlers must set Cancel to swallow the exception; with no handler it is always rethrown,
      // which resets the stack trace.
      if (args.Cancel == false)
        throw exception;
    }

    #endregion  // IMPLEMENTATION

    #region DATA MEMBERS

    /// <summary>
    /// A process-wide registry with no locking; all access is expected on one thread.
    /// </summary>
    private static TaskCollection     s_tasks = new TaskCollection();

    #endregion  // DATA MEMBERS
  }
}  // Bribelio.Core.Multitasking
