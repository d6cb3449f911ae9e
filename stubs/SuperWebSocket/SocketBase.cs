// Stands in for the SuperSocket.SocketBase library (server configuration, socket mode, close reasons
// and session event handlers), written from the callers in 015.
namespace SuperSocket.SocketBase
{
    public delegate void SessionHandler<TAppSession>(TAppSession session);

    public delegate void SessionHandler<TAppSession, TParam>(TAppSession session, TParam value);

    public enum SocketMode
    {
        Tcp,
        Udp,
    }

    /// <summary>
    /// Why a session closed.
    /// </summary>
    public enum CloseReason
    {
        Unknown,
        ServerShutdown,
        ClientClosing,
        ServerClosing,
        ApplicationError,
        SocketError,
        TimeOut,
        ProtocolError,
        InternalError,
    }
}

namespace SuperSocket.SocketBase.Config
{
    /// <summary>
    /// Settings shared by all servers of a process; none are read here.
    /// </summary>
    public class RootConfig
    {
    }

    /// <summary>
    /// Settings of one server. Ip is an address or "Any"; times are in seconds except SendTimeOut,
    /// in milliseconds; MaxRequestLength is the longest message a client may send, in bytes.
    /// </summary>
    public class ServerConfig
    {
        public string Name { get; set; }
        public string Ip { get; set; } = "Any";
        public int Port { get; set; }
        public SocketMode Mode { get; set; } = SocketMode.Tcp;
        public bool ClearIdleSession { get; set; }
        public int ClearIdleSessionInterval { get; set; } = 120;
        public int IdleSessionTimeOut { get; set; } = 300;
        public int SendTimeOut { get; set; } = 5000;
        public int MaxRequestLength { get; set; } = 1024;
        public int SendingQueueSize { get; set; } = 5;
        public int SendBufferSize { get; set; } = 2048;
        public int ReceiveBufferSize { get; set; } = 4096;
    }
}
