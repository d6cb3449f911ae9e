using DortaTra.WebServer.ExpressWrapper.DataConverters;
using System;

namespace DortaTra.WebServer.ExpressWrapper.Services.Configuration
{
	/// <summary>
	/// Data structure holding values relative to the configuration updates event.
	/// </summary>
	public class ConfigurationEventArgs : EventArgs
	{
		/// <summary>
		/// Gets or sets the updated property.
		/// </summary>
		public LorledorSystemConfigurationProperty UpdatedProperty { get; set; }

		/// <summary>
		/// Initializes a new instance of the <see cref="ConfigurationEventArgs"/> class.
		/// </summary>
		/// <param name="property">The updated property.</param>
		public ConfigurationEventArgs(LorledorSystemConfigurationProperty property)
		{
			UpdatedProperty = property;
		}
	}
}
