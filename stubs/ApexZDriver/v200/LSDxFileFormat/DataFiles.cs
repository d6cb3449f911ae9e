// Stands in for the ApexZ driver library: reading downloaded data files. The formats are this
// stand-in's own: an .lsdx entry is one JSON document
//   {"header": {"firmware", "modelName", "serialNumber", "calibration"}, "samples": [...], "auditTrails": [...]},
// an LSD file the same parts in binary ("LSD1", then length-prefixed UTF-8 JSON: header, each
// sample, each audit entry), a CSV file "#key=value" header lines, then one row per sample.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Threading.Tasks;
using ApexZDriver.Instrument;
using ApexZDriver.v200.Concretes;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace ApexZDriver.v200.LSDxFileFormat
{
    public enum InstrumentDataSource
    {
        LSDFile,
        CsvFile,
        LSDXBinFile,
    }

    /// <summary>
    /// What a reader tells about its progress after each record.
    /// </summary>
    public class ProgressReport
    {
        public string ModelName { get; set; }
        public string SerialNumber { get; set; }
        public int ExpectedRecords { get; set; }
        public int GoodRecords { get; set; }
        public int FailedRecords { get; set; }
    }

    public class FileHeader
    {
        public string Firmware { get; set; }
        public string ModelName { get; set; }
        public string SerialNumber { get; set; }
        public Calibration Calibration { get; set; }
    }

    public interface IDataFile
    {
        FileHeader FileHeader { get; }
        IList<SimplifiedSample> Samples { get; }
        IList<AuditTrail> AuditTrails { get; }

        /// <summary>
        /// Reads the whole file; false when the header cannot be read. Records that cannot be read
        /// are counted as failed and left out.
        /// </summary>
        Task<bool> ParseFile(IProgress<ProgressReport> progress);
    }

    public abstract class DataFileBase : IDataFile
    {
        public FileHeader FileHeader { get; protected set; }
        public IList<SimplifiedSample> Samples { get; } = new List<SimplifiedSample>();
        public IList<AuditTrail> AuditTrails { get; } = new List<AuditTrail>();

        protected ProgressReport Report = new ProgressReport();

        public abstract Task<bool> ParseFile(IProgress<ProgressReport> progress);

        protected void Start(IProgress<ProgressReport> progress, int expected)
        {
            Report = new ProgressReport { ModelName = FileHeader.ModelName, SerialNumber = FileHeader.SerialNumber, ExpectedRecords = expected };
            progress?.Report(Copy());
        }

        protected void Add(JToken record, IProgress<ProgressReport> progress)
        {
            try
            {
                Samples.Add(record.ToObject<SimplifiedSample>(JsonChannel.Serializer));
                Report.GoodRecords++;
            }
            catch (Exception)
            {
                Report.FailedRecords++;
            }
            progress?.Report(Copy());
        }

        protected void AddAudit(JToken entry)
        {
            try
            {
                AuditTrails.Add(entry.ToObject<AuditTrail>(JsonChannel.Serializer));
            }
            catch (Exception)
            {
                // An unreadable audit entry is left out.
            }
        }

        private ProgressReport Copy() => new ProgressReport
        {
            ModelName = Report.ModelName, SerialNumber = Report.SerialNumber, ExpectedRecords = Report.ExpectedRecords,
            GoodRecords = Report.GoodRecords, FailedRecords = Report.FailedRecords,
        };

        protected static JToken Parse(string text)
        {
            using (var reader = new JsonTextReader(new StringReader(text)) { DateParseHandling = DateParseHandling.None })
                return JToken.Load(reader);
        }
    }

    /// <summary>
    /// The JSON document inside an .lsdx archive.
    /// </summary>
    public class LSDxFile : DataFileBase
    {
        private readonly TextReader reader;

        public LSDxFile(StreamReader reader)
        {
            this.reader = reader;
        }

        public override async Task<bool> ParseFile(IProgress<ProgressReport> progress)
        {
            JObject document;
            try
            {
                document = Parse(await reader.ReadToEndAsync().ConfigureAwait(false)) as JObject;
                FileHeader = document?["header"]?.ToObject<FileHeader>(JsonChannel.Serializer);
            }
            catch (Exception)
            {
                return false;
            }
            if (FileHeader == null) return false;

            var samples = document["samples"] as JArray ?? new JArray();
            Start(progress, samples.Count);
            foreach (var sample in samples)
                Add(sample, progress);
            foreach (var entry in document["auditTrails"] as JArray ?? new JArray())
                AddAudit(entry);
            return true;
        }
    }

    /// <summary>
    /// The binary form: "LSD1", then length-prefixed UTF-8 JSON texts (header, sample count, samples,
    /// audit count, audit entries).
    /// </summary>
    public class LSDFile : DataFileBase
    {
        public const string Magic = "LSD1";
        private readonly Stream stream;

        public LSDFile(Stream stream)
        {
            this.stream = stream;
        }

        public override Task<bool> ParseFile(IProgress<ProgressReport> progress)
        {
            return Task.Run(() =>
            {
                var reader = new BinaryReader(stream, Encoding.UTF8);
                int count;
                try
                {
                    if (Encoding.ASCII.GetString(reader.ReadBytes(4)) != Magic) return false;
                    FileHeader = Parse(reader.ReadString()).ToObject<FileHeader>(JsonChannel.Serializer);
                    count = reader.ReadInt32();
                }
                catch (Exception)
                {
                    return false;
                }
                Start(progress, count);
                try
                {
                    for (var i = 0; i < count; i++)
                        Add(Parse(reader.ReadString()), progress);
                    var audits = reader.ReadInt32();
                    for (var i = 0; i < audits; i++)
                        AddAudit(Parse(reader.ReadString()));
                }
                catch (EndOfStreamException)
                {
                    // A cut-off file keeps what was read; the records not reached count as failed.
                    Report.FailedRecords = count - Report.GoodRecords;
                    progress?.Report(Report);
                }
                return true;
            });
        }

        /// <summary>
        /// Writes the binary form (used to make files for import).
        /// </summary>
        public static void Write(Stream output, FileHeader header, IEnumerable<SimplifiedSample> samples, IEnumerable<AuditTrail> auditTrails)
        {
            var writer = new BinaryWriter(output, Encoding.UTF8);
            writer.Write(Encoding.ASCII.GetBytes(Magic));
            writer.Write(JsonConvert.SerializeObject(header, JsonChannel.SerializerSettings));
            var list = new List<SimplifiedSample>(samples);
            writer.Write(list.Count);
            foreach (var sample in list)
                writer.Write(JsonConvert.SerializeObject(sample, JsonChannel.SerializerSettings));
            var audits = new List<AuditTrail>(auditTrails ?? new AuditTrail[0]);
            writer.Write(audits.Count);
            foreach (var entry in audits)
                writer.Write(JsonConvert.SerializeObject(entry, JsonChannel.SerializerSettings));
            writer.Flush();
        }
    }
}
