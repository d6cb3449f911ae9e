/*
 * Adds a background Task to the COM port connection. Receive operations return without blocking,
 * and the task's RequestingProcessing event drives the base poll. Polling here goes through the
 * task while it is yielding, and waiting also steps the TaskManager.
 */
#region Using Directives

using System;
using System.Diagnostics.CodeAnalysis;

using Bribelio.Core;
using Bribelio.Core.Multitasking;

#endregion

namespace Bribelio.Instrumentation
{
	[SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "ComPort")]
	public class MultitaskedComPortConnection : ComPortConnection
	{
		private Task m_task;

		public MultitaskedComPortConnection()
			: base(true)
		{
			m_task = new Task();
			m_task.RequestingProcessing += OnRequestingProcessing;
			// The task is started in the constructor, so polling through it works from the start.
			m_task.Start();
		}

		private void OnRequestingProcessing(object sender, EventArgs e)
		{
			base.PollExecution();
		}

		public void PollExecutionUntilEnded()
		{
			while (this.IsExecutingOperation)
			{
				System.Threading.Thread.Sleep(10);

				// Polls directly only while the task is processing, then lets TaskManager run
				// every task, which can raise RequestingProcessing.
				if (m_task.IsProcessing)
				{ PollExecution(); }

				TaskManager.ProcessAllTasks();
			}
		}

		public new void PollExecution()
		{
			// A yielding task is asked to run the poll itself; otherwise the poll runs here
			// directly.
			if (m_task.State == TaskState.Yielding)
			{
				m_task.RequestProcessing();
			}
			else
			{
				base.PollExecution();
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				m_task.RequestStop();
				// Asks the task to stop and runs it with ProcessUntil(1000), then detaches the
				// handler before the base class closes the port.
				m_task.ProcessUntil(1000);
				m_task.RequestingProcessing -= OnRequestingProcessing;
			}

			base.Dispose(disposing);
		}
	}
}
