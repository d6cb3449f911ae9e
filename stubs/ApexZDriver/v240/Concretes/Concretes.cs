// Stands in for the ApexZ driver library: records of 2.4 firmware.
namespace ApexZDriver.v240.Concretes
{
    public class InstrumentConfig : ApexZDriver.v230.Concretes.InstrumentConfig
    {
    }
}
