using System;
using DortaTra.WebServer.ExpressWrapper.DataConverters;

namespace DortaTra.WebServer.ExpressWrapper.Services.Configuration
{
	/// <summary>
	/// Reads and writes the system configuration and raises an event when a property changes.
	/// </summary>
	public interface IConfigurationService
	{
		event EventHandler<ConfigurationEventArgs> UpdatedConfigProperty;

		//
		// Summary:
		//     Confirms that it was able to write the System Configuration record to the database.
		bool UpdateSystemConfiguration(LorledorSystemConfiguration config);

		
		LorledorSystemConfiguration GetSystemConfiguration();
	}
}
