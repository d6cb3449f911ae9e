using DortaTra.DataStructures.Statuses;
using System;

namespace DortaTra.WebServer.ExpressWrapper.Services.Status
{
	/// <summary>
	/// Data structure holding values relative to the system status updates event.
	/// </summary>
	public class SystemStatusEventArgs : EventArgs
	{
		/// <summary>
		/// Gets or sets the updated status.
		/// </summary>
		public LorledorSystemStatus UpdatedStatus { get; set; }

		/// <summary>
		/// Initializes a new instance of the <see cref="SystemStatusEventArgs"/> class.
		/// </summary>
		/// <param name="status">The updated status.</param>
		public SystemStatusEventArgs(LorledorSystemStatus status)
		{
			UpdatedStatus = status;
		}
	}

	/// <summary>
	/// Service class for accessing system status.
	/// </summary>
	public class SystemStatusService : ISystemStatusService
	{
		/// <summary>
		/// The system status.
		/// </summary>
		protected LorledorSystemStatus systemStatus;

		/// <summary>
		/// The express status services wrapper.
		/// </summary>
		protected IExpressStatusServicesWrapper statusService;

		/// <summary>
		/// Gets the system status.
		/// </summary>
		public LorledorSystemStatus SystemStatus
		{
			get { return systemStatus; }
		}

		/// <summary>
		/// Occurs when updated system status.
		/// </summary>
		public event EventHandler<SystemStatusEventArgs> UpdatedSystemStatus;

		/// <summary>
		/// Initializes a new instance of the <see cref="SystemStatusService"/> class.
		/// </summary>
		/// <param name="statusService">The status service.</param>
		public SystemStatusService(IExpressStatusServicesWrapper statusService)
		{
			this.statusService = statusService;
			this.systemStatus = new LorledorSystemStatus(statusService.SystemStatus);
			this.statusService.UpdatedSystemStatus += systemStatusUpdateHandler;
		}

		/// <summary>
		/// Handles system status updates.
		/// </summary>
		/// <param name="sender">The event sender.</param>
		/// <param name="e">The event arguments for system status.</param>
		public void systemStatusUpdateHandler(object sender, EventArgsCurrentCompositeStateStatus<CurrentSystemStatus> e)
		{
			systemStatus = new LorledorSystemStatus(e.Status);
			var handler = UpdatedSystemStatus;
			if (handler != null)
			{
				SystemStatusEventArgs args = new SystemStatusEventArgs(systemStatus);
				handler(this, args);
			}
		}
	}
}
