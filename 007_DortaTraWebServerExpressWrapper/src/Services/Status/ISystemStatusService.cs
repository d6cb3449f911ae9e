/*
 * Exposes the current LorledorSystemStatus together with an UpdatedSystemStatus event that carries
 * SystemStatusEventArgs.
 */
using System;
using DortaTra.Database.Properties;
using DortaTra.WebServer.ExpressWrapper.DataConverters;

namespace DortaTra.WebServer.ExpressWrapper.Services.Status
{
	public interface ISystemStatusService
	{
		event EventHandler<SystemStatusEventArgs> UpdatedSystemStatus;

		LorledorSystemStatus SystemStatus { get; }
	}
}
