// Stands in for the ApexZ driver library: the instrument class for 2.3 firmware.
using ApexZDriver.Instrument;

namespace ApexZDriver.v230
{
    public class ApexZInstrument : Generation2Instrument<ApexZDriver.v210.Concretes.CurrentSettings, ApexZDriver.v230.Concretes.Recipe, ApexZDriver.v230.Concretes.InstrumentConfig>
    {
    }
}
