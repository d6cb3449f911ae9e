#region Using Directives

using System;

using Bribelio.Core;
using Bribelio.Core.Multitasking;

#endregion

namespace Bribelio.Instrumentation
{
	/// <summary>
	/// A TCP port connection whose operations run without blocking the caller; a task polls them
	/// each time the task manager processes its tasks.
	/// </summary>
	public class MultitaskedTcpPortConnection : TcpPortConnection
	{
		private Task m_task;

		public MultitaskedTcpPortConnection()
			: base(true)
		{
			m_task = new Task();
			m_task.RequestingProcessing += OnRequestingProcessing;
			m_task.Start();
		}

		private void OnRequestingProcessing(object sender, EventArgs e)
		{
			base.PollExecution();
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
				m_task.ProcessUntil(1000);
				m_task.RequestingProcessing -= OnRequestingProcessing;
			}

			base.Dispose(disposing);
		}
	}
}
