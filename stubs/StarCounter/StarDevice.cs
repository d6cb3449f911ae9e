// Stand-in for a Star particle counter: its Modbus register map, answered from the counter's own
// state. Holding registers 40001.. carry device information, settings, the command register,
// location names, data types, units and enables and the manifold sequence; input registers
// 30001.. carry the data record chosen by the data index (-1 the newest, 0 the oldest buffered);
// coils 1-4 are the relays. While running, the counter samples for its sample time, waits its
// hold time and stores a record (timestamp, sample time, location or manifold position, status,
// 16 cumulative counts, 16 analog floats, valid bits) in a ring buffer.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Threading;

namespace StarCounter
{
    public class StarDevice
    {
        public const int RecordRegisters = 74;
        public const int BlockRegisters = 72;
        public const int MaxLocationNames = 200;
        public const int MaxSequencePositions = 256;

        // Device status bits (40003).
        public const ushort StatusRunning = 0x0001;
        public const ushort StatusSampling = 0x0002;
        public const ushort StatusNewData = 0x0004;
        public const ushort StatusError = 0x0008;
        public const ushort StatusPausing = 0x0100;

        private readonly object m_lock = new object();
        private readonly List<ushort[]> m_buffer = new List<ushort[]>();
        private readonly ushort[] m_locationNames = new ushort[MaxLocationNames * 4];
        private readonly ushort[] m_sequence = new ushort[MaxSequencePositions];
        private readonly bool[] m_relays = new bool[4];
        private readonly Dictionary<int, ushort> m_otherHolding = new Dictionary<int, ushort>();
        private readonly Random m_random;
        private Timer m_timer;

        private TimeSpan m_clockOffset = TimeSpan.Zero;
        private ushort m_clockHigh, m_clockLow;
        private ushort m_lastCommand;
        private bool m_running, m_sampling, m_newData, m_pausing, m_remote, m_validating;
        private DateTime m_phaseEnd;
        private DateTime m_sampleStart;
        private int m_sequenceIndex;
        private int m_sampleNumber;

        public StarDevice()
        {
            Address = 1;
            MapVersion = 148;
            Firmware = 470;
            SerialNumber = 123456;
            ProductName = "APC";
            ModelName = "Solair 3100";
            FlowRate = 100;
            ViewVolume = 10000;
            FlowUnits = "CFM";
            SampleTime = 60;
            BufferCapacity = 500;
            LocationNumber = 1;
            LocationNameCount = MaxLocationNames;
            ParticleSizes = new[] { "0.3", "0.5", "1.0", "5.0" };
            Analogs = new[] { new AnalogChannel("TEMP", "C", 21.5), new AnalogChannel("RH", "%", 45.0) };
            m_random = new Random(SerialNumber);
        }

        #region Settings (from the command line)

        public int Address { get; set; }
        public int MapVersion { get; set; }
        public int Firmware { get; set; }
        public int SerialNumber { get; set; }
        public string ProductName { get; set; }
        public string ModelName { get; set; }
        /// <summary>Flow rate in hundredths of a cubic foot per minute (raw for liquid counters).</summary>
        public int FlowRate { get; set; }
        /// <summary>View volume in hundredths of a percent.</summary>
        public int ViewVolume { get; set; }
        public string FlowUnits { get; set; }
        public int BufferCapacity { get; set; }
        public int LocationNameCount { get; set; }
        public bool LocationNamesHalved { get; set; }
        public string[] ParticleSizes { get; set; }
        public AnalogChannel[] Analogs { get; set; }
        /// <summary>Status byte stored with each record (bad laser 1, bad flow 2, overflow 4...).</summary>
        public byte RecordStatus { get; set; }
        /// <summary>Particle channels (bit 0 = channel 1) whose counts are marked not valid.</summary>
        public ushort InvalidParticleChannels { get; set; }

        #endregion

        #region State the registers change

        public int InitialDelay { get; set; }
        public int HoldTime { get; set; }
        public int SampleTime { get; set; }
        public short DataIndex { get; private set; }
        public int LocationNumber { get; set; }
        public int RelayMode { get; private set; }
        public int Options { get; private set; }
        public int Cycles { get; private set; }
        public bool Running { get { lock (m_lock) return m_running; } }
        public bool Remote { get { lock (m_lock) return m_remote; } }
        public bool Validating { get { lock (m_lock) return m_validating; } }
        /// <summary>Local time as the counter's clock shows it; SaveClock sets the offset.</summary>
        public DateTime Clock { get { return DateTime.Now + m_clockOffset; } }
        public TimeSpan ClockOffset { get { return m_clockOffset; } set { m_clockOffset = value; } }
        /// <summary>A copy of the buffered records, oldest first.</summary>
        public List<ushort[]> Records { get { lock (m_lock) return new List<ushort[]>(m_buffer); } }
        public int RecordCount { get { lock (m_lock) return m_buffer.Count; } }
        public bool Relay(int i) { lock (m_lock) return m_relays[i]; }

        public string LocationName(int location)
        {
            lock (m_lock)
            {
                int n = LocationNamesHalved ? 2 : 4;
                var sb = new StringBuilder();
                for (int i = 0; i < n; i++)
                {
                    int index = (location - 1) * n + i;
                    if (index < 0 || index >= m_locationNames.Length)
                        break;
                    AppendChars(sb, m_locationNames[index]);
                }
                return sb.ToString().TrimEnd('\0', ' ');
            }
        }

        /// <summary>Manifold positions to visit in turn (0 ends the sequence).</summary>
        public void SetSequence(IList<int> positions)
        {
            lock (m_lock)
            {
                Array.Clear(m_sequence, 0, m_sequence.Length);
                for (int i = 0; i < positions.Count && i < m_sequence.Length; i++)
                    m_sequence[i] = (ushort)positions[i];
            }
        }

        #endregion

        /// <summary>
        /// Starts the sampling clock; when running is true the counter samples from now on.
        /// Records stored before now (timestamps one sample period apart) prefill the buffer.
        /// </summary>
        public void Begin(bool running, int bufferedRecords)
        {
            lock (m_lock)
            {
                DateTime start = Clock.AddSeconds(-(double)bufferedRecords * Period);
                for (int i = 0; i < bufferedRecords; i++)
                    StoreRecord(start.AddSeconds((double)i * Period));
                m_newData = false;
                DataIndex = -1;
                // an active count sampler with the pause-aware map waits for its start command
                if (running && !(ProductName == "VIABLE" && MapVersion >= 149))
                    StartSampling();
            }
            m_timer = new Timer(state => Tick(), null, 100, 100);
        }

        public void End()
        {
            if (m_timer != null)
                m_timer.Dispose();
        }

        private int Period { get { return Math.Max(1, SampleTime + HoldTime); } }

        #region Sampling

        private void StartSampling()
        {
            m_running = true;
            m_pausing = false;
            m_sampling = false;
            m_phaseEnd = DateTime.Now.AddSeconds(InitialDelay);
        }

        private void Tick()
        {
            lock (m_lock)
            {
                if (!m_running || m_pausing || DateTime.Now < m_phaseEnd)
                    return;

                if (!m_sampling)
                {
                    // delay or hold over: a sample begins
                    m_sampling = true;
                    m_sampleStart = Clock;
                    m_phaseEnd = DateTime.Now.AddSeconds(Math.Max(1, SampleTime));
                }
                else
                {
                    // sample over: the record is stored and the hold begins
                    m_sampling = false;
                    StoreRecord(m_sampleStart);
                    m_newData = true;
                    m_phaseEnd = DateTime.Now.AddSeconds(HoldTime);
                }
            }
        }

        private void StoreRecord(DateTime timestamp)
        {
            var rec = new ushort[RecordRegisters];
            int seconds = (int)(timestamp - new DateTime(1970, 1, 1)).TotalSeconds;
            SetInt(rec, 0, seconds);
            SetInt(rec, 2, SampleTime);

            int position = LocationNumber;
            if (m_sequence[0] != 0)
            {
                if (m_sequenceIndex >= m_sequence.Length || m_sequence[m_sequenceIndex] == 0)
                    m_sequenceIndex = 0;
                position = m_sequence[m_sequenceIndex++];
            }
            SetInt(rec, 4, position);
            rec[7] = RecordStatus;

            // cumulative counts fall with size: counts of a channel include every larger particle
            double minutes = SampleTime / 60.0;
            double flow = FlowRate / 100.0;
            int previous = int.MaxValue;
            ushort particleValid = 0;
            for (int i = 0; i < ParticleSizes.Length && i < 16; i++)
            {
                double size = double.Parse(ParticleSizes[i], CultureInfo.InvariantCulture);
                // Unlike a real counter, which measures its counts, this stub makes them up. The
                // mean falls with particle size as (0.3/size)^2.2, scaled by the sample minutes
                // and the flow in cubic feet per minute. That mean is multiplied by a random
                // factor from 0.8 to 1.2, drawn from the generator seeded in the constructor.
                // Example: size 0.5 with sample time 60 and flow rate 100 gives 3000 × 0.6^2.2 ≈
                // 975, so the stored count lies between about 780 and 1170, capped at the count of
                // the channel before it.
                double mean = 3000.0 * Math.Pow(0.3 / size, 2.2) * minutes * flow;
                int count = (int)Math.Round(mean * (0.8 + 0.4 * m_random.NextDouble()));
                count = Math.Min(count, previous);
                previous = count;
                // an AMC manifold controller sends its counts as floats
                if (ProductName == "CONTROLLER" && ModelName.ToUpper().Contains("AMC"))
                    SetFloat(rec, 8 + 2 * i, count);
                else
                    SetInt(rec, 8 + 2 * i, count);
                particleValid |= (ushort)(1 << i);
            }

            ushort analogValid = 0;
            for (int i = 0; i < Analogs.Length && i < 16; i++)
            {
                // Unlike a real counter, which reads its sensors, this stub makes up the analog
                // values. Each is the channel's fixed value plus a sine of amplitude 0.5 that
                // moves on with every stored record. With the default channels, TEMP stays between
                // 21.0 and 22.0 and RH between 44.5 and 45.5.
                double value = Analogs[i].Value + 0.5 * Math.Sin(m_sampleNumber / 5.0 + i);
                SetFloat(rec, 40 + 2 * i, value);
                analogValid |= (ushort)(1 << i);
            }
            rec[72] = analogValid;
            rec[73] = (ushort)(particleValid & ~InvalidParticleChannels);
            m_sampleNumber++;

            if (m_buffer.Count >= BufferCapacity)
                m_buffer.RemoveAt(0);
            m_buffer.Add(rec);
        }

        #endregion

        #region Register map

        public ushort DeviceStatus
        {
            get
            {
                ushort status = 0;
                // an active count sampler (VIABLE) stays running while its sampling is stopped, and
                // its sampling bit tells the sampling mode (also in hold or pause)
                bool sampler = ProductName == "VIABLE";
                if (m_running || sampler) status |= StatusRunning;
                if (m_sampling || (sampler && m_running)) status |= StatusSampling;
                if (m_newData) status |= StatusNewData;
                if (m_pausing) status |= StatusPausing;
                return status;
            }
        }

        /// <summary>Holding register at a PLC address (40001..).</summary>
        public ushort ReadHolding(int plc)
        {
            lock (m_lock)
            {
                int offset = plc - 40001;
                if (offset >= 0 && offset < 60)
                    return DeviceInfo(offset);
                if (plc == 40199)
                    return (ushort)LocationNameCount;
                if (plc >= 40200 && plc < 40200 + m_locationNames.Length)
                    return m_locationNames[plc - 40200];
                if (plc >= 41001 && plc < 41001 + BlockRegisters)
                    return TypesBlock(plc - 41001);
                if (plc >= 42001 && plc < 42001 + BlockRegisters)
                    return UnitsBlock(plc - 42001);
                if (plc >= 43001 && plc < 43001 + BlockRegisters)
                    return EnablesBlock(plc - 43001);
                if (plc >= 46001 && plc < 46001 + m_sequence.Length)
                    return m_sequence[plc - 46001];
                ushort value;
                return m_otherHolding.TryGetValue(plc, out value) ? value : (ushort)0;
            }
        }

        /// <summary>Input register at a PLC address (30001..).</summary>
        public ushort ReadInput(int plc)
        {
            lock (m_lock)
            {
                if (plc >= 30001 && plc < 30001 + RecordRegisters)
                {
                    ushort[] rec = SelectedRecord();
                    return rec == null ? (ushort)0 : rec[plc - 30001];
                }
                // the blocks of maps before 1.3.8
                if (plc >= 31001 && plc < 31001 + BlockRegisters)
                    return EnablesBlock(plc - 31001);
                if (plc >= 32001 && plc < 32001 + BlockRegisters)
                    return TypesBlock(plc - 32001);
                if (plc >= 33001 && plc < 33001 + BlockRegisters)
                    return UnitsBlock(plc - 33001);
                return 0;
            }
        }

        /// <summary>A read of the data record that ends at the newest record clears the new-data bit.</summary>
        public void RecordRead()
        {
            lock (m_lock)
            {
                if (DataIndex < 0)
                    m_newData = false;
            }
        }

        /// <summary>Writes a holding register; false when the register or value is refused.</summary>
        public bool WriteHolding(int plc, ushort value)
        {
            lock (m_lock)
            {
                switch (plc)
                {
                    case 40002: return Command(value);
                    case 40025: DataIndex = (short)value; return true;
                    case 40026: LocationNumber = value; return true;
                    case 40027: m_clockHigh = value; return true;
                    case 40028: m_clockLow = value; return true;
                    case 40029: InitialDelay = High(InitialDelay, value); return true;
                    case 40030: InitialDelay = Low(InitialDelay, value); return true;
                    case 40031: HoldTime = High(HoldTime, value); return true;
                    case 40032: HoldTime = Low(HoldTime, value); return true;
                    case 40033: SampleTime = High(SampleTime, value); return true;
                    case 40034: SampleTime = Low(SampleTime, value); return true;
                    case 40037: RelayMode = value; return true;
                    case 40050: Options = value; return true;
                    case 40053: Cycles = value; return true;
                }
                if (plc >= 40200 && plc < 40200 + m_locationNames.Length)
                {
                    m_locationNames[plc - 40200] = value;
                    return true;
                }
                if (plc >= 46001 && plc < 46001 + m_sequence.Length)
                {
                    m_sequence[plc - 46001] = value;
                    return true;
                }
                if (plc == 40001 || (plc >= 40003 && plc <= 40024))
                    return false;
                m_otherHolding[plc] = value;
                return true;
            }
        }

        public bool ReadCoil(int plc)
        {
            lock (m_lock)
                return plc >= 1 && plc <= 4 && m_relays[plc - 1];
        }

        public bool WriteCoil(int plc, bool on)
        {
            lock (m_lock)
            {
                if (plc < 1 || plc > 4)
                    return false;
                m_relays[plc - 1] = on;
                return true;
            }
        }

        private bool Command(ushort command)
        {
            switch (command)
            {
                case 1: case 4: break;                               // save all, save parameters
                case 2: InitialDelay = 0; HoldTime = 0; SampleTime = 60; break; // restore defaults
                case 3: m_buffer.Clear(); DataIndex = -1; m_newData = false; break; // delete data
                case 5: m_remote = true; break;
                case 6: m_remote = false; break;
                case 7: case 8: case 9: case 10: break;              // pump, external counter
                case 11: StartSampling(); break;
                case 12: m_running = false; m_sampling = false; m_pausing = false; break;
                case 13:
                    // the clock registers hold local time as seconds since 1970
                    int seconds = (m_clockHigh << 16) | m_clockLow;
                    m_clockOffset = new DateTime(1970, 1, 1).AddSeconds(seconds) - DateTime.Now;
                    if (m_clockOffset.Duration() < TimeSpan.FromSeconds(2))
                        m_clockOffset = TimeSpan.Zero;
                    break;
                case 15: if (m_running) m_pausing = true; break;
                case 16: m_pausing = false; break;
                case 17: m_validating = true; break;
                case 18: m_validating = false; break;
                case 192: case 576: case 1152: break;                // baud rates
                default: return false;
            }
            m_lastCommand = command;
            return true;
        }

        private ushort DeviceInfo(int offset)
        {
            switch (offset)
            {
                case 0: return (ushort)MapVersion;
                case 1: return m_lastCommand;
                case 2: return DeviceStatus;
                case 3: return (ushort)Firmware;
                case 4: return (ushort)(SerialNumber >> 16);
                case 5: return (ushort)SerialNumber;
                case 22: return (ushort)FlowRate;
                case 23: return (ushort)m_buffer.Count;
                case 24: return (ushort)DataIndex;
                case 25: return (ushort)LocationNumber;
                case 26: return (ushort)(ClockSeconds >> 16);
                case 27: return (ushort)ClockSeconds;
                case 28: return (ushort)(InitialDelay >> 16);
                case 29: return (ushort)InitialDelay;
                case 30: return (ushort)(HoldTime >> 16);
                case 31: return (ushort)HoldTime;
                case 32: return (ushort)(SampleTime >> 16);
                case 33: return (ushort)SampleTime;
                case 36: return (ushort)RelayMode;
                case 39: return (ushort)ViewVolume;
                case 49: return (ushort)(Options | (LocationNamesHalved ? 0x0008 : 0));
                case 52: return (ushort)Cycles;
            }
            if (offset >= 6 && offset < 14)
                return Text(ProductName, offset - 6);
            if (offset >= 14 && offset < 22)
                return Text(ModelName, offset - 14);
            if (offset >= 40 && offset < 42)
                return Text(FlowUnits, offset - 40);
            return 0;
        }

        private int ClockSeconds { get { return (int)(Clock - new DateTime(1970, 1, 1)).TotalSeconds; } }

        private ushort[] SelectedRecord()
        {
            if (m_buffer.Count == 0)
                return null;
            if (DataIndex < 0)
                return m_buffer[m_buffer.Count - 1];
            return DataIndex < m_buffer.Count ? m_buffer[DataIndex] : null;
        }

        // Blocks of 72 registers: [2..3] sample time, particle channels at 8.., analogs at 40..
        private ushort TypesBlock(int offset)
        {
            string text = BlockText(offset, i => ParticleSizes[i], i => Analogs[i].Type);
            return text == null ? (ushort)0 : Text(text, (offset & 1));
        }

        private ushort UnitsBlock(int offset)
        {
            if (offset == 2 || offset == 3)
                return Text("s", offset - 2);
            string text = BlockText(offset, i => "#", i => Analogs[i].Units);
            return text == null ? (ushort)0 : Text(text, (offset & 1));
        }

        private ushort EnablesBlock(int offset)
        {
            // both registers of an enabled pair hold 1: bit 0 of the second one for maps from
            // 1.3.8, the first one not zero for older maps
            return BlockText(offset, i => "1", i => "1") == null ? (ushort)0 : (ushort)1;
        }

        private string BlockText(int offset, Func<int, string> particle, Func<int, string> analog)
        {
            if (offset >= 8 && offset < 40)
            {
                int i = (offset - 8) / 2;
                return i < ParticleSizes.Length ? particle(i) : null;
            }
            if (offset >= 40 && offset < 72)
            {
                int i = (offset - 40) / 2;
                return i < Analogs.Length ? analog(i) : null;
            }
            return null;
        }

        #endregion

        #region Helpers

        private static int High(int value, ushort high) { return (high << 16) | (value & 0xFFFF); }
        private static int Low(int value, ushort low) { return (int)(value & 0xFFFF0000) | low; }

        private static void SetInt(ushort[] regs, int index, int value)
        {
            // 32-bit values are sent high word first
            regs[index] = (ushort)((value >> 16) & 0xFFFF);
            regs[index + 1] = (ushort)(value & 0xFFFF);
        }

        private static void SetFloat(ushort[] regs, int index, double value)
        {
            // floats are sent low word first
            int bits = BitConverter.ToInt32(BitConverter.GetBytes((float)value), 0);
            regs[index] = (ushort)(bits & 0xFFFF);
            regs[index + 1] = (ushort)((bits >> 16) & 0xFFFF);
        }

        /// <summary>Register n of a text, two characters a register, high byte first.</summary>
        private static ushort Text(string text, int n)
        {
            int hi = 2 * n < text.Length ? text[2 * n] & 0xFF : 0;
            int lo = 2 * n + 1 < text.Length ? text[2 * n + 1] & 0xFF : 0;
            return (ushort)((hi << 8) | lo);
        }

        private static void AppendChars(StringBuilder sb, ushort reg)
        {
            sb.Append((char)(reg >> 8));
            sb.Append((char)(reg & 0xFF));
        }

        #endregion
    }

    public class AnalogChannel
    {
        public AnalogChannel(string type, string units, double value)
        {
            Type = type;
            Units = units;
            Value = value;
        }

        public string Type { get; private set; }
        public string Units { get; private set; }
        public double Value { get; private set; }
    }
}
