#region Assemblies
using System.Reflection;
#endregion

namespace DataCollector
{
    /// <summary>
    /// The Version class provides the version information.
    /// </summary>
    public class Version
    {
        /// <summary>
        /// Gets the LORLEDOR Service For .Net Framework version.
        /// </summary>
        public System.Version DataCollector
        {
            // Here typeof(Version) means this class, not System.Version, so the version read is
            // this assembly's.
            get { return Assembly.GetAssembly(typeof(Version)).GetName().Version; }
        }

        /// <summary>
        /// Gets the LORLEDOR Service For .Net Framework dependency component version.
        /// </summary>
        public System.Version LORLEDOR_Service_DataCollector
        {
            // Gives the assembly version, not the file version.
            get { return Assembly.GetAssembly(typeof(LORLEDOR.Service.HostService)).GetName().Version; }
        }
    }
}
