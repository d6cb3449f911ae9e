// Stands in for the ApexZ driver library: what every instrument class of every firmware offers.
using System.Threading.Tasks;
using ApexZDriver.Communication.Concretes;

namespace ApexZDriver.Communication
{
    public interface IApexZInstrumentBase
    {
        /// <summary>
        /// The instrument's own description, read when the connection was made.
        /// </summary>
        AutoDiscoverResponse InstrumentInfo { get; }

        /// <summary>
        /// Closes the websocket. forceTerminateConnection aborts it without the closing handshake;
        /// logout ends the logged-in session first; throwOnError lets errors of the close escape.
        /// </summary>
        Task Close(bool forceTerminateConnection = false, bool logout = false, bool throwOnError = false);
    }
}
