using DortaTra.DataStructures.DataSets;
using DortaTra.WebServer.ExpressWrapper.DataConverters;
using System.Collections.Generic;

namespace DortaTra.WebServer.ExpressWrapper.Services.Data
{
    /// <summary>
    /// DataTypeService
    /// </summary>
    public class DataTypeService : IDataTypeService
    {
        /// <summary>
        /// Gets the data type from the provided typestring.
        /// </summary>
        /// <param name="typeString">The typestring.</param>
        /// <returns>The data type</returns>
        public LorledorDataType GetDataType(string typeString)
        {
            // Descriptions are cached per type string for the life of this instance; the lock
            // serializes both lookup and insert.
            LorledorDataType dataType;
            lock (dictionaryLock)
            {
                // A null typeString makes Dictionary throw ArgumentNullException.
                if (!cachedTypes.TryGetValue(typeString, out dataType))
                {
                    dataType = GetLorledorDataType(typeString);
                    cachedTypes.Add(typeString, dataType);
                }
            }

            // return a clone because these objects aren't used by a single thread
            return dataType.Clone();
        }

        /// <summary>
        /// Gets the LORLEDOR data type.
        /// </summary>
        /// <param name="typeString">The type string.</param>
        /// <returns>The LORLEDOR data type</returns>
        protected LorledorDataType GetLorledorDataType(string typeString)
        {
            DataType ExpressDataType = new DataType(typeString);
            return new LorledorDataType(ExpressDataType.TypeString, ExpressDataType.Name, ExpressDataType.FullName);
        }

        /// <summary>
        /// The type cache for performance
        /// </summary>
        protected Dictionary<string, LorledorDataType> cachedTypes = new Dictionary<string, LorledorDataType>();
        private object dictionaryLock = new object();
    }
}
