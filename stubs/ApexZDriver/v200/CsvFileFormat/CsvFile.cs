// Stands in for the ApexZ driver library: reading a CSV data export. Header lines "#key=value"
// (firmware, modelName, serialNumber, flowRate, flowRateUnits, channelLabels with ';' between
// labels), then a column line "timestamp,location,locationName,<channel labels…>,<analog labels…>,alarm,warning"
// and one line per sample.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using ApexZDriver.Instrument.Components;
using ApexZDriver.v200.Concretes;
using ApexZDriver.v200.LSDxFileFormat;

namespace ApexZDriver.v200.CsvFileFormat
{
    public class CsvFile : DataFileBase
    {
        private readonly TextReader reader;

        public CsvFile(StreamReader reader)
        {
            this.reader = reader;
        }

        public override async Task<bool> ParseFile(IProgress<ProgressReport> progress)
        {
            var lines = new List<string>();
            string line;
            while ((line = await reader.ReadLineAsync().ConfigureAwait(false)) != null)
                if (line.Trim().Length > 0) lines.Add(line);

            var header = lines.TakeWhile(l => l.StartsWith("#", StringComparison.Ordinal))
                .Select(l => l.Substring(1).Split(new[] { '=' }, 2)).Where(p => p.Length == 2)
                .ToDictionary(p => p[0].Trim(), p => p[1].Trim(), StringComparer.OrdinalIgnoreCase);
            var rows = lines.SkipWhile(l => l.StartsWith("#", StringComparison.Ordinal)).ToList();
            if (rows.Count == 0 || !header.TryGetValue("channelLabels", out var labelText)) return false;

            var labels = labelText.Split(';');
            header.TryGetValue("flowRate", out var flowRate);
            FileHeader = new FileHeader
            {
                Firmware = header.TryGetValue("firmware", out var firmware) ? firmware : null,
                ModelName = header.TryGetValue("modelName", out var model) ? model : null,
                SerialNumber = header.TryGetValue("serialNumber", out var serial) ? serial : null,
                Calibration = new Calibration
                {
                    InstrumentParam = new CalibrationInstrumentParam { Model = model, SerialNumber = serial },
                    FlowParam = new CalibrationFlowParam
                    {
                        FlowRate = double.TryParse(flowRate, NumberStyles.Float, CultureInfo.InvariantCulture, out var rate) ? rate : 0,
                        FlowRateUnits = header.TryGetValue("flowRateUnits", out var units) ? units : null,
                    },
                    ChannelParam = new CalibrationChannelParam { ChannelLabels = labels.ToList() },
                },
            };

            var columns = rows[0].Split(',');
            var analogLabels = columns.Skip(3 + labels.Length).Take(columns.Length - 5 - labels.Length).ToList();
            Start(progress, rows.Count - 1);
            foreach (var row in rows.Skip(1))
            {
                var cells = row.Split(',');
                SimplifiedSample sample = null;
                try
                {
                    if (cells.Length != columns.Length) throw new FormatException();
                    var location = int.Parse(cells[1], CultureInfo.InvariantCulture);
                    sample = new SimplifiedSample
                    {
                        timestamp = DateTimeOffset.Parse(cells[0], CultureInfo.InvariantCulture).LocalDateTime,
                        location = new Location { id = location, locationNumber = location, name = cells[2] },
                        channelLabels = labels.ToList(),
                        channelData = cells.Skip(3).Take(labels.Length).Select(c => long.Parse(c, CultureInfo.InvariantCulture)).ToList(),
                        analogLabels = analogLabels,
                        analogData = cells.Skip(3 + labels.Length).Take(analogLabels.Count)
                            .Select(c => c.Length == 0 ? (double?)null : double.Parse(c, CultureInfo.InvariantCulture)).ToList(),
                        recordStatus = new RecordStatus { alarm = bool.Parse(cells[cells.Length - 2]), warning = bool.Parse(cells[cells.Length - 1]) },
                    };
                    sample.validAnalogs = sample.analogData.Select(a => a.HasValue).ToList();
                }
                catch (Exception)
                {
                    sample = null;
                }
                if (sample == null)
                {
                    Report.FailedRecords++;
                    continue;
                }
                Samples.Add(sample);
                Report.GoodRecords++;
                progress?.Report(new ProgressReport
                {
                    ModelName = Report.ModelName, SerialNumber = Report.SerialNumber, ExpectedRecords = Report.ExpectedRecords,
                    GoodRecords = Report.GoodRecords, FailedRecords = Report.FailedRecords,
                });
            }
            return true;
        }
    }
}
