/*
 * Checks writing and reading data sets, the derived series computed from them, CurrentData,
 * CurrentDataCollection, Summation and UnitServices. Write stores two points for one data type on
 * channel 1, at T1 and at T2 (the second flagged BadFlow), and returns the data set ID. AddVirtual
 * registers a configuration for a derived type by adding current data, then looks up the ID it was
 * given. Read loads one data set over a window from one minute before T1 to one minute after T2.
 * The first two tests register an instrument with a 1.0 CFM flow before writing, and derived
 * volumes use that flow.
 */
using System;
using DortaTra.Database.DataSets;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Instrumentation.Devices;
using Xunit;

namespace DortaTra.Database.Tests
{
    [Collection("Database")]
    public class DataSetTests
    {
        /// <summary>
        /// The instrument numbers 501 to 504 keep each test's data sets apart in the shared
        /// database.
        /// </summary>
        const int Instrument = 501, Location = 20;
        static readonly DateTime T1 = new DateTime(2024, 3, 1, 10, 0, 0), T2 = T1.AddMinutes(2);

        public DataSetTests(DatabaseFixture db) { }

        /// <summary>
        /// The data set is chosen by instrument, location, channel and type name.
        /// </summary>
        static int Write(string sType, Units units, double v1, double v2, int iInstrument = Instrument)
        {
            var writer = new DataSetWriter
            {
                InstrumentID = iInstrument, LocationID = Location, InstrumentChannel = 1,
                DataType = new DataType(sType), Units = units
            };
            writer.WriteDataPoint(new DataPoint(v1, T1, new Status(StatusBits.None)));
            writer.WriteDataPoint(new DataPoint(v2, T2, new Status(StatusBits.BadFlow)));
            return writer.GetOrCreateCurrentDataObject().Config.DataSetID;
        }

        static int AddVirtual(string sType, Units units, int iInstrument = Instrument)
        {
            // The ID passed is -1, and the assigned one is looked up by parameters after adding.
            var cfg = new ConfigDataSet(-1, iInstrument, Location, 1, new DataType(sType), units, true);
            DataSetServices.CurrentData.Add(new CurrentData(cfg));
            return DataSetServices.Items.GetByParameters(iInstrument, Location, 1, new DataType(sType)).DataSetID;
        }

        static double[] Read(int iDataSetID)
        {
            var reader = new DataSetReader();
            Assert.True(reader.SetTimeRange(T1.AddMinutes(-1), T2.AddMinutes(1)));
            Assert.True(reader.Load(iDataSetID));
            DataSet ds = reader.get_DataSet(iDataSetID);
            var values = new double[ds.Count];
            for (int i = 0; i < values.Length; i++) values[i] = ds[i].Value;
            return values;
        }

        [Fact]
        public void WrittenPointsReadBackAndDerivedSeriesFollowFromCountsAndSampleTime()
        {
            // Flow 1.0 CFM, in cubic feet per minute.
            InstrumentServices.Items.Add(new ConfigInstrument(Instrument, "APC", "Test APC", T1, 1.0f, UnitTypes.CubicFeetPerMinute));
            // Counts at 0.5 um are 100 then 60, at 1.0 um 30 then 20; sample time is 1 then 2
            // minutes.
            int idCounts05 = Write("0.5", UnitTypes.Count, 100, 60);
            Write("1.0", UnitTypes.Count, 30, 20);
            Write("STIM", UnitTypes.Minutes, 1, 2);

            // Writer then reader: values, time order and the stored status.
            Assert.Equal(new double[] { 100, 60 }, Read(idCounts05));
            Assert.True(DataSetWriter.HasDataPoint(idCounts05, T2));
            Assert.True(DataSetServices.DataExistsForDataSet(idCounts05));
            // Writing points leaves the data set in the Sampling state.
            Assert.Equal(DataCollectionState.Sampling, DataSetServices.CurrentData[idCounts05].DataCollectionState);

            // Sample volume = minutes x CFM in ft3; concentration = counts / ft3 at equal times.
            Assert.Equal(new double[] { 1, 2 }, Read(AddVirtual("SVOL", UnitTypes.FeetCubed)));
            Assert.Equal(new double[] { 100, 30 }, Read(AddVirtual("C0.5", UnitTypes.ParticlesPerCubicFoot)));

            // Differential = this size minus the next larger; the largest size is copied.
            Assert.Equal(new double[] { 70, 40 }, Read(AddVirtual("D0.5", UnitTypes.Count)));
            Assert.Equal(new double[] { 30, 20 }, Read(AddVirtual("D1.0", UnitTypes.Count)));

            // IAQ mass: differential counts per m3 times the mass of a 1.0 um particle (density 2.5).
            double dMass = Math.CalcParticleMass(1.0, 0.0, 2.5);
            double[] iaq = Read(AddVirtual("I1.0", UnitTypes.MicrogramsPerCubicMeter));
            // 1 ft3 is 1 / 35.314667 m3, so 30 counts in 1 ft3 is about 1059 per m3, which is then
            // multiplied by the particle mass.
            Assert.Equal(30 / (1 / 35.314667) * dMass, iaq[0], 6);
            Assert.Equal(20 / (2 / 35.314667) * dMass, iaq[1], 6);
        }

        [Fact]
        public void ConcentrationKeepsCountsSampledBetweenTwoVolumePoints()
        {
            const int iInstrument = 502;
            InstrumentServices.Items.Add(new ConfigInstrument(iInstrument, "APC", "Test APC 502", T1, 1.0f, UnitTypes.CubicFeetPerMinute));
            Write("STIM", UnitTypes.Minutes, 1, 2, iInstrument);
            int idCounts = Write("0.5", UnitTypes.Count, 100, 60, iInstrument);
            var writer = new DataSetWriter
            {
                InstrumentID = iInstrument, LocationID = Location, InstrumentChannel = 1,
                DataType = new DataType("0.5"), Units = UnitTypes.Count
            };
            writer.WriteDataPoint(new DataPoint(80, T1.AddMinutes(1), new Status(StatusBits.None)));
            // The extra point at T1 + 1 min reads back in time order, between the other two.
            Assert.Equal(new double[] { 100, 80, 60 }, Read(idCounts));

            // The volume series still has only the two points at T1 and T2.
            Assert.Equal(new double[] { 1, 2 }, Read(AddVirtual("SVOL", UnitTypes.FeetCubed, iInstrument)));

            // The count at T1 + 1 min has no volume point; the count at T2 still meets its volume.
            Assert.Equal(new double[] { 100, 30 }, Read(AddVirtual("C0.5", UnitTypes.ParticlesPerCubicFoot, iInstrument)));
        }

        [Fact]
        public void AUnitsUpdateIsNoNewReadingAndLeavesAStoppedSetStopped()
        {
            var data = new CurrentData(new ConfigDataSet(-1, 503, Location, 1, new DataType("0.5"), UnitTypes.Count, false));
            // The point is set in memory only; this CurrentData is not written through a
            // DataSetWriter.
            data.UpdateData(new DataPoint(100, T1, new Status(StatusBits.None)), UnitTypes.Count);
            data.UpdateStatus(DataCollectionState.Stopped);
            int iReceived = 0;
            data.ReceivedCurrentData += (sender, e) => iReceived++;

            // An update to the same units raises no ReceivedCurrentData, keeps the Stopped state
            // and keeps the value.
            data.UpdateUnits(UnitTypes.Count);

            Assert.Equal(DataCollectionState.Stopped, data.DataCollectionState);
            Assert.Equal(0, iReceived);
            Assert.Equal(100, data.DataPoint.Value);
        }

        [Fact]
        public void ACollectionRefusesANewIdentifierWithAKeyItAlreadyHolds()
        {
            var col = new CurrentDataCollection();
            Assert.True(col.Add(new CurrentData(new ConfigDataSet(1, 504, Location, 1, new DataType("0.5"), UnitTypes.Count, false))));

            // Same instrument, location, channel and type as the first, with a new ID: Add returns
            // false and leaves the collection unchanged.
            Assert.False(col.Add(new CurrentData(new ConfigDataSet(2, 504, Location, 1, new DataType("0.5"), UnitTypes.Count, false))));
            Assert.Equal(1, col.Count);
            Assert.False(col.ContainsDataSetID(2));
        }

        [Fact]
        public void SummationEmitsPerBlockOrRollsOverTheLastReadings()
        {
            var block = new Summation(Summation.SummationType.Block, 1, 1.0, UnitTypes.FeetCubed);
            var rolling = new Summation(Summation.SummationType.Rolling, 1, 1.0, UnitTypes.FeetCubed);
            int[] counts = { 10, 20, 30, 40 };
            var blockSums = new System.Collections.Generic.List<int>();
            var rollingSums = new System.Collections.Generic.List<int>();
            for (int i = 0; i < counts.Length; i++)
            {
                int sum = 0;
                // With these settings, Block sums each pair of readings (10 + 20 = 30, 30 + 40 =
                // 70), while Rolling sums the last two once two are in (30, 50, 70).
                if (block.Add(0, counts[i], 0.5, T1.AddMinutes(i), ref sum)) blockSums.Add(sum);
                if (rolling.Add(0, counts[i], 0.5, T1.AddMinutes(i), ref sum)) rollingSums.Add(sum);
            }
            Assert.Equal(new[] { 30, 70 }, blockSums);
            Assert.Equal(new[] { 30, 50, 70 }, rollingSums);

            // A reading not newer than the last one is refused.
            int iSum = 0;
            // T1 is earlier than the last reading at T1 + 3 min, so Add returns false.
            Assert.False(block.Add(0, 5, 0.5, T1, ref iSum));
        }

        [Fact]
        public void UnitsConvertByScaleAndOffsetInvertReciprocalsAndLeaveUnsupportedPairs()
        {
            // 100 × 1.8 + 32 = 212.
            Assert.Equal(212.0, UnitServices.Convert(100, UnitTypes.Celsius, UnitTypes.Fahrenheit), 6);
            Assert.Equal(28.316846592, UnitServices.Convert(1, UnitTypes.FeetCubed, UnitTypes.Liters), 3);
            Assert.True(UnitServices.CanConvert(UnitTypes.Celsius, UnitTypes.Kelvin));

            // Conductivity and resistivity are reciprocal: inverted, not scaled.
            Assert.True(UnitServices.CanInvert(UnitTypes.MicroSiemensPerCentimeter, UnitTypes.MegaOhmsCentimeter));
            // A reciprocal pair is reported by CanInvert, not by CanConvert.
            Assert.False(UnitServices.CanConvert(UnitTypes.MicroSiemensPerCentimeter, UnitTypes.MegaOhmsCentimeter));

            // Unsupported pairs pass the value through unchanged.
            Assert.False(UnitServices.CanConvert(UnitTypes.Celsius, UnitTypes.Liters));
            Assert.Equal(42.0, UnitServices.Convert(42, UnitTypes.Celsius, UnitTypes.Liters));

            // A plain size name defaults to counts, a C-prefixed size to particles per cubic foot,
            // and differential pressure to inches of water.
            Assert.Equal(UnitTypes.Count, UnitServices.GetDefault(new DataType("0.5")));
            Assert.Equal(UnitTypes.ParticlesPerCubicFoot, UnitServices.GetDefault(new DataType("C0.5")));
            Assert.Equal(UnitTypes.InchesH2O, UnitServices.GetDefault(DataTypes.DiffPressure));
            // Converting the ID to its string and back gives the same ID.
            Assert.Equal(UnitTypeID.FeetCubed, UnitServices.TypeStringToTypeID(UnitServices.TypeIDToTypeString(UnitTypeID.FeetCubed)));
        }
    }
}
