using System;

namespace DortaTra.Database.Licensing
{
    /// <summary>
    /// The licence options by name, for IsOptionLicensed. Each is the option's dongle memory index
    /// in OptionKeys.
    /// </summary>
    public static class LmsLicenseOptions
    {
        public const Int32 DataTables = OptionKeys.OptionDataTables;
        public const Int32 Graphs = OptionKeys.OptionGraphs;
        public const Int32 Maps = OptionKeys.OptionMaps;
        public const Int32 MaxInstruments = OptionKeys.OptionMaxInstruments;
        public const Int32 ParticleStdReports = OptionKeys.OptionParticleStdReports;
        public const Int32 RealTimeStatus = OptionKeys.OptionRealTimeStatus;
        public const Int32 AlarmTriggers = OptionKeys.OptionAlarmTriggers;
        public const Int32 OPCDaServerOutput = OptionKeys.OptionOPCDaServerOutput;
    }
}
