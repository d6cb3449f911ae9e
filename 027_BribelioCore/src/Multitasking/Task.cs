/*
 * Runs a cooperative task through a state machine. Start moves it from Stopped through Starting to
 * Yielding. Each RequestProcessing call runs one unit of work in Processing and then returns to
 * Yielding. RequestStop takes a Yielding task through Stopping back to Stopped. Starting and
 * Stopping handlers can cancel these moves, and the work comes from an override or from
 * RequestingProcessing handlers. A stop asked for while the task is busy is kept in a flag and
 * carried out by the next processing call.
 */
#region Using Directives

using System;
using System.ComponentModel;
using System.Threading;

#endregion

namespace Bribelio.Core.Multitasking
{
	public class Task
	{
		#region Public Events

		public event EventHandler<CancelEventArgs> Starting;
		public event EventHandler<EventArgs> Started;
		public event EventHandler<CancelEventArgs> Stopping;
		public event EventHandler<EventArgs> Stopped;
		public event EventHandler<EventArgs> RequestingProcessing;
		public event EventHandler<EventArgs> Processed;

		#endregion

		#region Constructors

		public Task()
		{
			this.m_name = String.Empty;
			this.m_currentState = TaskState.Stopped;

			this.m_wasStopRequested = false;
		}

		#endregion

		#region Instance Properties

		public String Name
		{
			get
			{
				return this.m_name;
			}
			set
			{
				if (value == null)
				{
					value = String.Empty;
				}

				this.m_name = value;
			}
		}

		#endregion

		#region Public Methods

		public override String ToString()
		{
			return this.m_name;
		}

		#region Start()

		public void Start()
		{
			if (IsRunning)
			{
				return;
			}

			// Check if we can start.
			if (this.Starting != null)
			{
				CancelEventArgs args = new CancelEventArgs();
				this.Starting(this, args);

				if (args.Cancel)
				{
					return;
				}
			}

			this.m_currentState = TaskState.Starting;

			// Add this task to the task manager.
			TaskManager.Add(this);

			// Call the main operation.
			try
			{
				OnStart();
			}
			catch
			{
				// If OnStart throws, the state goes back to Stopped before the exception is
				// rethrown, so Start can be called again.
				this.m_currentState = TaskState.Stopped;
				throw;
			}

			// Start yielding for processing.
			this.m_currentState = TaskState.Yielding;

			// Notify that we have started.
			if (this.Started != null)
			{
				this.Started(this, EventArgs.Empty);
			}
		}

		#endregion

		#region RequestStop()

		/// <summary>
		/// The pending flag is cleared on entry and set again only for a busy task, so a refused or
		/// cancelled call leaves no stop pending.
		/// </summary>
		public void RequestStop()
		{
			// Turn off our flag.
			this.m_wasStopRequested = false;

			// Check that we are valid to be stopped.
			if ((m_currentState == TaskState.Stopping) || (m_currentState == TaskState.Stopped))
			{
				return;
			}
			else if (this.m_currentState != TaskState.Yielding)
			{
				// We are operating. Don't stop...
				this.m_wasStopRequested = true;
				return;
			}

			// Check if we can stop.
			if (this.Stopping != null)
			{
				CancelEventArgs args = new CancelEventArgs();
				this.Stopping(this, args);

				if (args.Cancel)
				{
					return;
				}
			}

			this.m_currentState = TaskState.Stopping;

			// Call the main operation.
			OnStop();

			this.m_currentState = TaskState.Stopped;

			// Notify that we have stopped.
			if (this.Stopped != null)
			{
				this.Stopped(this, EventArgs.Empty);
			}
		}

		#endregion

		#region RequestProcessing()

		public void RequestProcessing()
		{
			// Only a Stopped task throws; in Starting, Processing or Stopping the call returns
			// quietly, so OnProcess is never entered twice at once.
			if (m_currentState == TaskState.Stopped)
			{
				throw new InvalidOperationException(
					"A Multitasking.Task must be started before calling its RequestProcessing() method.");
			}
			else if (this.m_currentState != TaskState.Yielding)
			{
				return;
			}

			if (this.m_wasStopRequested)
			{
				RequestStop();
				return;
			}

			try
			{
				this.m_currentState = TaskState.Processing;
				OnProcess();
			}
			finally
			{
				// The finally block restores Yielding even when OnProcess throws, but Processed is
				// then not raised.
				this.m_currentState = TaskState.Yielding;
			}

			// Notify that we have processed.
			if (this.Processed != null)
			{
				this.Processed(this, EventArgs.Empty);
			}

			// Check if we were told to stop.
			if (this.m_wasStopRequested)
			{
				// Handles a RequestStop made during OnProcess, which only set the flag because the
				// state was Processing.
				RequestStop();
			}
		}

		#endregion

		#region ProcessUntil()

		public void ProcessUntil(TimeSpan value)
		{
			// The cast truncates, so 1.9 ms becomes 1, and anything under 1 ms becomes 0 and is
			// rejected below.
			ProcessUntil((Int32) value.TotalMilliseconds);
		}

		public void ProcessUntil(Int32 milliseconds)
		{
			if (milliseconds < 1)
			{
				throw new ArgumentOutOfRangeException("milliseconds");
			}

			Ticks target = Ticks.Now.AddMilliseconds(milliseconds);

			// Time is checked only between passes, so the loop can run one pass plus the 10 ms
			// sleep past the target; it ends early once this task stops.
			while (this.IsRunning && (Ticks.Now.CompareTo(target) < 0))
			{
				TaskManager.ProcessAllTasks();
				Thread.Sleep(10);
			}
		}

		public void ProcessUntilStopped()
		{
			while (this.IsRunning)
			{
				TaskManager.ProcessAllTasks();
				Thread.Sleep(10);
			}
		}

		#endregion

		#endregion

		#region Value Properties

		public TaskState State
		{
			get
			{
				return this.m_currentState;
			}
		}

		#endregion

		#region Logical Properties

		public Boolean IsRunning
		{
			get
			{
				return (m_currentState != TaskState.Stopped);
			}
		}

		public Boolean IsProcessing
		{
			get
			{
				return (this.m_currentState == TaskState.Processing);
			}
		}

		#endregion
		
		#region Protected Methods

		protected virtual void OnStart()
		{
			// Nothing by default.
		}

		/// <remarks>Handle only if you don't have background processing.</remarks>
		protected virtual void OnProcess()
		{
			// With no override and no handler, every processing pass throws here.
			if (this.RequestingProcessing == null)
			{
				throw new NotImplementedException(
					"Multitasking.Task's process operation is not being handled.");
			}

			// Ask the handlers to process.
			this.RequestingProcessing(this, EventArgs.Empty);
		}

		protected virtual void OnStop()
		{
			// Nothing by default.
		}

		#endregion
		
		#region Fields

		private String m_name;
		private TaskState m_currentState;
		private Boolean m_wasStopRequested;

		#endregion
	}
}
