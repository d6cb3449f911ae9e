using DortaTra.WebServer.ExpressWrapper.DataConverters;

namespace DortaTra.WebServer.ExpressWrapper.Services.Data
{
	/// <summary>
	/// Resolves data types by name.
	/// </summary>
	public interface IDataTypeService
	{
		/// <summary>
		/// Returns the LorledorDataType for the provided type name. If a data type with that name is not found, the currently defined 'Other' data type will be returned.
		/// I.E. a new default instance will never be created.
		/// </summary>
		/// <param name="typeString">The Name for the Data Type.</param>
		/// <returns>The LorledorDataType, or the currently defined 'Other' data type if not found.</returns>
		LorledorDataType GetDataType(string typeString);
		
	}
}
