using System;
using DortaTra.Database.Properties;

namespace DortaTra.WebServer.ExpressWrapper.Services.Configuration
{
	/// <summary>
	/// Typed access to stored properties; Set reports whether the value was persisted.
	/// </summary>
	public interface IExpressPropertyManagerWrapper
	{
		//
		// Summary:
		//     Raised after a property in the collection is modified so applications may respond
		//     to changes.
		event EventHandler<EventArgsProperty> PropertyModified;

		//
		// Summary:
		//     Gets a property value from the collection.
		//
		// Parameters:
		//   propertyKey:
		//     Friendly name of this property, also the key in the collection.
		//
		//   defaultValue:
		//     If property is not found, this instance will be created with the specified value.
		//
		// Returns:
		//     The value of the property.
		T Get<T>(string propertyKey, T defaultValue);
		//
		// Summary:
		//     Sets a property value by key. If the key doesn't exist, it will be added, otherwise
		//     the existing property will be modified.
		//
		// Parameters:
		//   propertyKey:
		//     Friendly name of this property, also the key in the collection
		//
		//   value:
		//     New value of the specified property.
		//
		// Returns:
		//     TRUE if the property was succesfully persisted to the database.
		bool Set<T>(string propertyKey, T value);
	}
}
