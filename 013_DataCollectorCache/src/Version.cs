/*
 * Reports the assembly versions of this library and of the cache assemblies it uses, each read on
 * every property access by reflecting on a type that assembly defines.
 */
using LORLEDOR.Cache.Instrument.Data;
using LORLEDOR.Cache.Instrument.Setting;
using System;

namespace DataCollector.Cache
{
    public class Version
    {
        /// <summary>
        /// Inside this class, typeof(Version) is this class, not System.Version, so this gives this
        /// library's own assembly version.
        /// </summary>
        public System.Version DataCollector_Cache { get { return System.Reflection.Assembly.GetAssembly(typeof(Version)).GetName().Version; } }
        public System.Version LORLEDOR_Cache { get { return System.Reflection.Assembly.GetAssembly(typeof(ICacheController)).GetName().Version; } }
        public System.Version LORLEDOR_Cache_Instrument_Data { get { return System.Reflection.Assembly.GetAssembly(typeof(DataCache)).GetName().Version; } }
        public System.Version LORLEDOR_Cache_Instrument_Setting { get { return System.Reflection.Assembly.GetAssembly(typeof(SettingCache)).GetName().Version; } }
    }
}
