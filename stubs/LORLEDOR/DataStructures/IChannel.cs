// Stands in for IChannel and Channel of the absent LORLEDOR.DataStructures library, written from
// their callers (025's SocketUtility, 026's SocketDriver): a channel of an instrument and its
// settings by name.
using System.Collections.Generic;
using LORLEDOR.Core;

namespace LORLEDOR.DataStructures
{
    public interface IChannel
    {
        int Identifier { get; set; }
        string ChannelType { get; set; }
        string ChannelName { get; set; }
        IDictionary<string, ISetting> Settings { get; set; }
    }

    public class Channel : IChannel
    {
        public int Identifier { get; set; }
        public string ChannelType { get; set; }
        public string ChannelName { get; set; }
        public IDictionary<string, ISetting> Settings { get; set; } = new Dictionary<string, ISetting>();
    }
}
