/*
 * Carries one setting's name, data and type; TryParse is not supported and always throws
 * NotSupportedException.
 */
using System;
using LORLEDOR.Core;

namespace LORLEDOR.Communication.Socket
{
    public class SocketSetting : ISocketSetting
    {
        public object Data { get; set; }
        public Type DataType { get; set; }
        public string Name { get; set; }
        public bool TryParse(string str)
        {
            throw new NotSupportedException();
        }
    }
}
