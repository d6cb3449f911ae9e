// Stands in for the ApexZ driver library: the instrument models a configuration file is made for.
namespace ApexZDriver.Instrument
{
    public enum ApexConfigType
    {
        Unknown,
        ApexZ3,
        ApexZ50,
    }
}
