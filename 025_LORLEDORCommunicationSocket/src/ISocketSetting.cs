using LORLEDOR.Core;

namespace LORLEDOR.Communication.Socket
{
    /// <summary>
    /// A setting read from or written to an instrument over a socket.
    /// </summary>
    public interface ISocketSetting : ISetting
    {
        bool TryParse(string str);
    }
}
