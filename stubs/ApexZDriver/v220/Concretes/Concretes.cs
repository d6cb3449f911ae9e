// Stands in for the ApexZ driver library: records of 2.2 firmware.
namespace ApexZDriver.v220.Concretes
{
    public class InstrumentConfig : ApexZDriver.v210.Concretes.InstrumentConfig
    {
    }
}
