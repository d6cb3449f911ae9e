// Stands in for ChannelType of the absent LORLEDOR.Core library, written from its caller (009's
// CacheController, which packs the value into channel keys as 1000 x value, the way the data cache
// adds 1000 for "Analog"): the kinds of channel an instrument reports.
namespace LORLEDOR.Core
{
    public enum ChannelType
    {
        Particle = 0,
        Analog = 1,
        Digital = 2,
    }
}
