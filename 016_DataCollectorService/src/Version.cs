/*
 * Exposes two assembly versions, read by reflection on each get: the assembly holding this class,
 * and the one defining the instrument service interface.
 */
using System;
using System.Reflection;

namespace DataCollector.Service
{
    public class Version
    {
        public Version()
        {
            
        }

        public System.Version DataCollector_Service
        {
            get
            {
                return Assembly.GetAssembly(typeof(Version)).GetName().Version;
            }
        }
        public System.Version LORLEDOR_Service
        {
            get
            {
                // Finds the assembly through a type it defines, not by assembly name.
                return Assembly.GetAssembly(typeof(LORLEDOR.Service.IInstrumentService)).GetName().Version;
            }
        }
    }
}
