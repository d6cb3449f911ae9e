// Stands in for the ApexZ driver library: the instrument class for 2.2 firmware.
using ApexZDriver.Instrument;

namespace ApexZDriver.v220
{
    public class ApexZInstrument : Generation2Instrument<ApexZDriver.v210.Concretes.CurrentSettings, ApexZDriver.v200.Concretes.Recipe, ApexZDriver.v220.Concretes.InstrumentConfig>
    {
    }
}
