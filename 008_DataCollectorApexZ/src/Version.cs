/*
 * Reports the version numbers of three assemblies, each located through a type it defines; every
 * property reads the assembly's name metadata again on each access.
 */
using System;
using System.Reflection;

namespace DataCollector.ApexZ
{
    public class Version
    {
        /// <summary>
        /// The return type is fully qualified because this class's own name hides System.Version.
        /// </summary>
        public System.Version DataCollector_ApexZ =>
            Assembly.GetAssembly(typeof(Version)).GetName().Version;

        public System.Version LORLEDOR_Communication_Socket =>
            Assembly.GetAssembly(typeof(LORLEDOR.Communication.Socket.ISocketConnection)).GetName().Version;

        public System.Version LORLEDOR_Instrument_Driver_Socket_v001 =>
            Assembly.GetAssembly(typeof(LORLEDOR.Instrument.Driver.Socket_v001.Concretes.SocketDriver)).GetName().Version;

    }
}
