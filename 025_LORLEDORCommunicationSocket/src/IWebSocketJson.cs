/*
 * JSON socket contract with an asynchronous connect to a remote URI that returns a success flag.
 */
using ApexZDriver.Communication;
using System;
using System.Threading.Tasks;

namespace LORLEDOR.Communication.Socket
{
    public interface IWebSocketJson : IJsonSocket, IDisposable
    {
        Task<bool> Connect(Uri remoteUri);
    }
}
