namespace DortaTra.WpfForms.Instrumentation.Drivers
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Threading.Tasks;
    using ApexZDriver.v200.Concretes;
    using Database;
    using Database.DataSets;
    using Database.Instrumentation.Devices;
    using DataStructures.DataSets;
    using DataStructures.Instrumentation.Devices;
    using Status = DataStructures.DataSets.Status;
    using WinForms = System.Windows.Forms;

    /// <summary>
    /// Saves samples downloaded from an ApexZ (or read from its data file) into the main database
    /// as downloaded data of the instrument the calibration names.
    /// </summary>
    public class ApexZDriverDownload
    {
        /// <summary>
        /// Writes every sample at the location ID its location.locationNumber holds (callers put
        /// the database location there first): sample time, sample volume, each particle channel's
        /// count with its normalized and differential sets, and each valid analog value. A sample
        /// whose sample time is already stored is skipped. Disabled particle channels are written
        /// only with includeDisabledChannels. The instrument (ID = serial number, as the real-time
        /// driver makes it) is added when new. Returns false when anything fails; the reason is
        /// logged.
        /// </summary>
        public Task<bool> SaveDataRecords(Calibration calibration, string firmware, IList<SimplifiedSample> records, bool includeDisabledChannels, WinForms.Form mainForm)
        {
            return Task.Run(() =>
            {
                try
                {
                    var instrument = GetInstrument(calibration, firmware);
                    var flowRate = UnitServices.Convert(calibration.FlowParam.FlowRate, new Units(calibration.FlowParam.FlowRateUnits), UnitTypes.CubicFeetPerMinute);
                    var writer = new DataSetGroupWriter();
                    var lastTimestamp = DateTime.MinValue;

                    foreach (var sample in records.OrderBy(x => x.timestamp))
                    {
                        var timestamp = sample.timestamp.ToLocalTime();
                        var location = sample.location.locationNumber;

                        // Moving to another location ends the data sets of the previous one.
                        if (writer.DataSetsLastWrittenTo.Count > 0 && writer.LocationID != location)
                        {
                            WriteOff(writer, lastTimestamp);
                        }

                        writer.DataCollectionType = DataCollectionTypes.Downloaded;
                        writer.InstrumentID = instrument.InstrumentID;
                        writer.LocationID = location;
                        writer.InstrumentChannel = 0;
                        writer.AggregateType = AggregateFunctionTypes.None;
                        Set(writer, DataTypes.SampleTime, UnitTypes.Seconds, false);
                        if (writer.HasDataPoint(timestamp))
                        {
                            continue;
                        }

                        lastTimestamp = timestamp;
                        var status = new Status(GetStatusBits(sample.recordStatus));
                        var sampleParam = sample.preset?.sampleParam ?? sample.certification.sampleParam;
                        var channelParam = sample.preset?.channelParam ?? sample.certification.channelParam;
                        writer.WriteDataPoint(new DataPoint(sampleParam.sampleTime, timestamp, status));

                        // Volume in ft3 from the calibrated flow rate, e.g. 60 s at 1 cfm is 1 ft3.
                        var volume = sampleParam.sampleTime / 60.0 * flowRate;
                        Set(writer, DataTypes.SampleVolume, UnitTypes.FeetCubed, true);
                        writer.WriteDataPoint(new DataPoint(volume, timestamp, status));

                        var channels = Math.Min(channelParam.channelMax, sample.channelData.Count);
                        for (var i = 0; i < channels; i++)
                        {
                            if (!channelParam.channelEnable[i] && !includeDisabledChannels)
                            {
                                continue;
                            }

                            var label = sample.channelLabels[i];
                            double count = sample.channelData[i];
                            Set(writer, new DataType(label), UnitTypes.Count, false);
                            writer.WriteDataPoint(new DataPoint(count, timestamp, status));

                            // The differential is this channel's count less the next larger
                            // channel's; the largest channel keeps its own count.
                            var next = i + 1 < channels ? sample.channelData[i + 1] : 0;
                            Set(writer, new DataType("D" + label), UnitTypes.Count, true);
                            writer.WriteDataPoint(new DataPoint(count - next, timestamp, status));

                            if (volume > double.Epsilon)
                            {
                                Set(writer, new DataType("C" + label), UnitTypes.ParticlesPerCubicFoot, true);
                                writer.WriteDataPoint(new DataPoint(count / volume, timestamp, status));
                            }
                        }

                        for (var i = 0; i < sample.analogData.Count; i++)
                        {
                            if (!sample.validAnalogs[i] || !sample.analogData[i].HasValue)
                            {
                                continue;
                            }

                            // Analog labels such as "Temp" and "RH" name the types TEMP and RH.
                            var type = new DataType(sample.analogLabels[i].ToUpperInvariant());
                            Set(writer, type, UnitServices.GetDefault(type), false);
                            writer.WriteDataPoint(new DataPoint(sample.analogData[i].Value, timestamp, status));
                        }
                    }

                    writer.InsertCurrentBuffer();
                    if (writer.DataSetsLastWrittenTo.Count > 0)
                    {
                        WriteOff(writer, lastTimestamp);
                    }

                    instrument.LastDownload = DateTime.Now;
                    InstrumentServices.Update(instrument.InstrumentID);
                    return true;
                }
                catch (Exception ex)
                {
                    Logging.DiagnosticServices.Log(ex);
                    return false;
                }
            });
        }

        private static ConfigInstrument GetInstrument(Calibration calibration, string firmware)
        {
            // The serial number must be a non-negative 32-bit integer string.
            var id = (int)Convert.ToUInt32(calibration.InstrumentParam.SerialNumber);
            var instrument = InstrumentServices.Items.GetItemById(id);
            if (instrument == null)
            {
                var model = calibration.InstrumentParam.Model;
                instrument = new ConfigInstrument(id, model, InstrumentServices.MakeName(model), ConfigInstrument.NeverDownloadedDate,
                    (float)calibration.FlowParam.FlowRate, new Units(calibration.FlowParam.FlowRateUnits), firmware, calibration.DueAt.ToShortDateString());
                if (!InstrumentServices.Items.Add(instrument))
                {
                    throw new InvalidOperationException("The instrument " + id + " could not be added.");
                }
            }

            return instrument;
        }

        private static void Set(DataSetWriter writer, DataType type, Units units, bool isVirtual)
        {
            writer.DataType = type;
            writer.Units = units;
            writer.VirtualFlag = isVirtual;
        }

        private static StatusBits GetStatusBits(ApexZDriver.Instrument.Components.RecordStatus recordStatus)
        {
            var bits = StatusBits.None;
            if (recordStatus == null)
            {
                return bits;
            }

            if (recordStatus.flow) bits |= StatusBits.BadFlow;
            if (recordStatus.laser) bits |= StatusBits.BadLaser;
            if (recordStatus.service) bits |= StatusBits.Service;
            return bits;
        }

        /// <summary>
        /// Marks each data set written since the last call as no longer collecting.
        /// </summary>
        private static void WriteOff(DataSetGroupWriter writer, DateTime timestamp)
        {
            writer.InsertCurrentBuffer();
            var statusWriter = new DataSetWriter();
            foreach (CurrentData data in writer.DataSetsLastWrittenTo)
            {
                statusWriter.CopySettingsFrom(data);
                statusWriter.WriteStatus(DataCollectionState.Stopped, timestamp);
            }

            writer.DataSetsLastWrittenTo.Clear();
        }
    }
}
