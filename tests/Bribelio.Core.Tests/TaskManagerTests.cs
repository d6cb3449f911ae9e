using System;
using System.Linq;
using Bribelio.Core.Multitasking;
using Xunit;

namespace Bribelio.Core.Tests
{
  public class TaskManagerTests
  {
    [Fact]
    public void TaskRunsWhenProcessedAndStopsOnRequest()
    {
      var task = new Task { Name = "counter" };
      int rounds = 0;
      task.RequestingProcessing += (s, e) => { if (++rounds == 2) task.RequestStop(); };

      task.Start();
      Assert.Contains(task, TaskManager.FetchTasksNamedAs("counter"));

      TaskManager.ProcessAllTasks();
      Assert.Equal(TaskState.Yielding, task.State);
      // The stop asked for while processing takes effect when the round ends.
      TaskManager.ProcessAllTasks();
      Assert.Equal(TaskState.Stopped, task.State);
      Assert.DoesNotContain(task, TaskManager.FetchRunningTasks());

      TaskManager.ProcessAllTasks();
      Assert.Equal(2, rounds);
      Assert.Throws<InvalidOperationException>(() => task.RequestProcessing());
    }

    [Fact]
    public void StartingHandlerCanCancelAndExceptionsNeedAHandlerToBeSwallowed()
    {
      var task = new Task();
      task.Starting += (s, e) => e.Cancel = true;
      task.Start();
      Assert.False(task.IsRunning);

      var failing = new Task();
      failing.RequestingProcessing += (s, e) => { throw new ApplicationException("boom"); };
      failing.Start();
      try
      {
        Assert.Throws<ApplicationException>(() => TaskManager.ProcessAllTasks());

        EventHandler<TaskExceptionEventArgs> handler = (s, e) => e.Cancel = true;
        TaskManager.TaskExceptionOccurred += handler;
        TaskManager.ProcessAllTasks();
        TaskManager.TaskExceptionOccurred -= handler;
        // The task is left yielding, so it can still be stopped.
        Assert.Equal(TaskState.Yielding, failing.State);
      }
      finally
      {
        TaskManager.RequestStop(failing);
      }
      Assert.False(TaskManager.FetchRunningTasks().Contains(failing));
    }
  }
}
