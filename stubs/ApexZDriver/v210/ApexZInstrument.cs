// Stands in for the ApexZ driver library: the instrument class for 2.1 firmware.
using ApexZDriver.Instrument;

namespace ApexZDriver.v210
{
    public class ApexZInstrument : Generation2Instrument<ApexZDriver.v210.Concretes.CurrentSettings, ApexZDriver.v200.Concretes.Recipe, ApexZDriver.v210.Concretes.InstrumentConfig>
    {
    }
}
