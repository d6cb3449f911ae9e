// Stands in for the ApexZ driver library: a socket that carries one JSON text per message.
using System;
using System.Threading.Tasks;

namespace ApexZDriver.Communication
{
    public interface IJsonSocket
    {
        bool IsConnected { get; }

        /// <summary>
        /// Sends one JSON text; false when the socket is not open or the send fails.
        /// </summary>
        Task<bool> Send(string json);

        /// <summary>
        /// Raised with each JSON text received.
        /// </summary>
        event Action<string> OnMessage;

        /// <summary>
        /// Raised once when the socket has closed, from either side.
        /// </summary>
        event Action OnClosed;

        Task Close(bool force);
    }
}
