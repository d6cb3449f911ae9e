/*
 * JSON socket contract with an asynchronous connect to a remote URI that returns a success flag.
 */
using ApexZDriver.Communication;
using System;
using System.Threading.Tasks;

namespace LORLEDOR.Communication.Socket.Interfaces
{
    public interface ISocketIoJson : IJsonSocket, IDisposable
    {
        Task<bool> Connect(Uri remoteUri);
    }
}
