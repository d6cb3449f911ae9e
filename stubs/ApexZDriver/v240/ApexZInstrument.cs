// Stands in for the ApexZ driver library: the instrument class for 2.4 firmware.
using ApexZDriver.Instrument;

namespace ApexZDriver.v240
{
    public class ApexZInstrument : Generation2Instrument<ApexZDriver.v210.Concretes.CurrentSettings, ApexZDriver.v230.Concretes.Recipe, ApexZDriver.v240.Concretes.InstrumentConfig>
    {
    }
}
