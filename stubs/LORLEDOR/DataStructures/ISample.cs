// Stands in for ISample and Sample of the absent LORLEDOR.DataStructures library, written from their
// callers (025's SocketUtility, 026): one channel's reading of one sample, before the readings of a
// sample are gathered into a device record.
using System;

namespace LORLEDOR.DataStructures
{
    public interface ISample
    {
        int ChannelNumber { get; set; }
        string ChannelType { get; set; }
        object Data { get; set; }
        bool InAlarm { get; set; }
        int Location { get; set; }
        DateTime Timestamp { get; set; }
        uint? SampleTime { get; set; }
        IChannel Channel { get; set; }
    }

    public class Sample : ISample
    {
        public int ChannelNumber { get; set; }
        public string ChannelType { get; set; }
        public object Data { get; set; }
        public bool InAlarm { get; set; }
        public int Location { get; set; }
        public DateTime Timestamp { get; set; }
        public uint? SampleTime { get; set; }
        public IChannel Channel { get; set; }
    }
}
