// Stands in for the ApexZ driver library: records that changed with 2.3 firmware.
namespace ApexZDriver.v230.Concretes
{
    /// <summary>
    /// From 2.3 on, a recipe may repeat its sequence.
    /// </summary>
    public class Recipe : ApexZDriver.v200.Concretes.Recipe
    {
        public int repeatCount { get; set; }
    }

    public class InstrumentConfig : ApexZDriver.v220.Concretes.InstrumentConfig
    {
    }
}
