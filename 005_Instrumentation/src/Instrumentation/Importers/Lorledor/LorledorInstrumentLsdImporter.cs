using System;
using System.Collections.Generic;
using Instrumentation.Drivers;
using Bribelio.Core;
using DortaTra.Core;
using DortaTra.Database;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Instrumentation.Devices;
using DortaTra.DataStructures.Locations;
using DortaTra.Database.DataSets;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.Locations;
using DortaTra.Database.Properties;
using DataSetWriter = DortaTra.Database.DataSets.DataSetWriter;
using IOException = System.IO.IOException;

namespace Instrumentation.Importers.Lorledor;

public class LorledorInstrumentLsdImporter : IDisposable
{
    //*********************************************************************************************
    // CONSTANTS
    //*********************************************************************************************

    /// <summary>
    /// The maximum number of particle counter channels supported by the instrument.
    /// </summary>
    public const int MaxParticleChannels = 8;

    /// <summary>
    /// The maximum number of analog input channels supported by the instrument.
    /// </summary>
    public const int MaxAnalogChannels = 4;

    /// <summary>
    /// The number of bytes in the header that begins the file.
    /// </summary>
    private const int HeaderByteLength = 94;

    /// <summary>
    /// The number of bytes that each data record in the file consists of.
    /// </summary>
    private const int DataRecordByteLength = 70;

    //*********************************************************************************************
    // PRIVATE VARIABLES
    //*********************************************************************************************

    /// <summary>
    /// A default ctor was required thus these variables are separated in spearate lines
    /// of code instead being simply initialized when they were defined.
    /// </summary>
    private bool m_bWasDisposed;
    private ImportedUnknownLocationHandler m_delUnknownLocationHandler;
    private System.IO.FileStream m_streamFile;
    private string m_sFileFormatVersion;
    private int m_iRecordIndex;
    private int m_iRecordCount;
    private ConfigInstrument m_cfgInstrument;
    private DateTime m_dtFirstTimestamp;
    private DateTime m_dtLastTimestamp;
    protected Summation m_SummationObj;
    private readonly DataSetGroupWriter m_dataSetWriter = new();

    /// <summary>
    /// A collection of descriptions that specify the channels that contain cumulative particle counts.
    /// </summary>
    private readonly InstrumentDataInputSettings[] m_cumulativeParticleChannels = new InstrumentDataInputSettings[MaxParticleChannels];
    /// <summary>
    /// A collection of descriptions that specify the channels that contain cumulative normalized particle counts.
    /// </summary>
    private readonly InstrumentDataInputSettings[] m_cumulativeNormalizedParticleChannels = new InstrumentDataInputSettings[MaxParticleChannels];

    /// <summary>
    /// A collection of descriptions that specify the channels that contain differential particle counts.
    /// </summary>
    protected InstrumentDataInputSettings[] m_inputDifferentialParticleChannels = new InstrumentDataInputSettings[MaxParticleChannels];

    /// <summary>
    /// A collection of descriptions that specify the channels that contain IAQ mass particle counts.
    /// </summary>
    protected InstrumentDataInputSettings[] m_inputIAQMassConcentrationChannels = new InstrumentDataInputSettings[MaxParticleChannels];

    /// <summary>
    /// A collection of descriptions that specify the channels that contain summation particle counts.
    /// </summary>
    protected InstrumentDataInputSettings[] m_inputSummationParticleChannels = new InstrumentDataInputSettings[MaxParticleChannels];

    //*********************************************************************************************

    /// <summary>
    /// A collection of descriptions that specify the analog input channels.
    /// </summary>
    private readonly InstrumentDataInputSettings[] m_analogChannels = new InstrumentDataInputSettings[MaxAnalogChannels];

    /// <summary>
    /// A dictionary that is used to keep track of which location names that were synchronized to additional locations.
    /// </summary>
    private readonly Dictionary<string, int> m_locationNameSyncTable = new();

    //*********************************************************************************************

    protected double[] m_ParticleMass = new double[MaxParticleChannels];

    //*********************************************************************************************
    // CONSTRUCTORS AND DESTRUCTOR
    //*********************************************************************************************

    public LorledorInstrumentLsdImporter()
	{
	    m_bWasDisposed = false;
	    m_delUnknownLocationHandler = null;
	    m_streamFile = null;
	    m_sFileFormatVersion = string.Empty;
        m_iRecordCount = 0;
        m_iRecordIndex = 0;
        m_cfgInstrument = null;
        m_dtFirstTimestamp = DateTime.MinValue;
        m_dtLastTimestamp = DateTime.MinValue;

	    // These defaults fix the units for each channel kind. Types and the enabled state are set
	    // per file in Load.
	    for (int iI = 0; iI <= m_cumulativeParticleChannels.Length - 1; iI ++)
	    {
	        InstrumentDataInputSettings descriptionChannel = new InstrumentDataInputSettings();
	        descriptionChannel.Units = UnitTypes.Count;
	        m_cumulativeParticleChannels[iI] = descriptionChannel;
	    }

	    for (int iI = 0; iI <= m_cumulativeNormalizedParticleChannels.Length - 1; iI ++)
	    {
	        InstrumentDataInputSettings descriptionChannel = new InstrumentDataInputSettings();
	        descriptionChannel.Units = UnitTypes.ParticlesPerCubicFoot;
	        descriptionChannel.VirtualFlag = true;
	        m_cumulativeNormalizedParticleChannels[iI] = descriptionChannel;
	    }

	    for (int iI = 0; iI <= m_inputDifferentialParticleChannels.Length - 1; iI ++)
	    {
	        InstrumentDataInputSettings descriptionChannel = new InstrumentDataInputSettings();
	        descriptionChannel.Units = UnitTypes.Count;
	        descriptionChannel.VirtualFlag = true;
	        m_inputDifferentialParticleChannels[iI] = descriptionChannel;
	    }

	    for (int iI = 0; iI <= m_inputIAQMassConcentrationChannels.Length - 1; iI ++)
	    {
	        InstrumentDataInputSettings descriptionChannel = new InstrumentDataInputSettings();
	        descriptionChannel.Units = UnitTypes.MicrogramsPerCubicMeter;
	        descriptionChannel.VirtualFlag = true;
	        m_inputIAQMassConcentrationChannels[iI] = descriptionChannel;
	    }

	    for (int iI = 0; iI <= m_inputSummationParticleChannels.Length - 1; iI ++)
	    {
	        InstrumentDataInputSettings descriptionChannel = new InstrumentDataInputSettings();
	        descriptionChannel.Units = UnitTypes.Count;
	        descriptionChannel.VirtualFlag = true;
	        m_inputSummationParticleChannels[iI] = descriptionChannel;
	    }

	    for (int iI = 0; iI <= m_analogChannels.Length - 1; iI ++)
	    {
	        InstrumentDataInputSettings descriptionChannel = new InstrumentDataInputSettings();
	        // Analog instrument channels are numbered from 1.
	        descriptionChannel.InstrumentChannel = (short) (iI + 1);
	        m_analogChannels[iI] = descriptionChannel;
	    }

        for (int iI = 0; iI <= m_ParticleMass.Length - 1; iI++)
        {
            m_ParticleMass[iI] = 0;
        }
    }

    //*********************************************************************************************
    // PROPERTIES
    //*********************************************************************************************

    /// <summary>
    /// Gets/sets a reference to the function to call when a location not found in the system is encountered.
    /// When this function is called the application should allow the user to ignore the it or sync
    /// the unknown location to an existing known location.
    /// </summary>
    public ImportedUnknownLocationHandler UnknownLocationDetectedHandler
    {
        get
        {
            ThrowExceptionIfDisposed();
            return m_delUnknownLocationHandler;
        }
	    set
        {
            ThrowExceptionIfDisposed();
            m_delUnknownLocationHandler = value;
        }
    }

    //*********************************************************************************************
    // METHODS
    //*********************************************************************************************

    /// <summary>
    /// Loads the file that is specified by the given file name.
    /// </summary>
    /// <param name="sFileName">Specifies the name of the file to load.</param>
    /// <returns>Returns the result of the operation. See LoadImportFileResult.</returns>
    public LoadImportFileResult Load(string sFileName)
    {
        ByteBufferReader readerBuffer = null;

        ThrowExceptionIfDisposed();

        if (string.IsNullOrEmpty(sFileName))
        {
            throw new ArgumentNullException(nameof(sFileName));
        }

        // Loading again first unloads, which also writes the Off statuses for the previous file.
        if (IsLoaded)
        {
            Unload();
        }

        m_iRecordIndex = 0;
        m_iRecordCount = 0;
        m_cfgInstrument = null;
        m_dtFirstTimestamp = DateTime.MinValue;
        m_dtLastTimestamp = DateTime.MaxValue;
        m_locationNameSyncTable.Clear();
        m_dataSetWriter.DataSetsLastWrittenTo.Clear();

        try
        {
            m_streamFile = System.IO.File.OpenRead(sFileName);

            // The file stream must be at least size of the file header or the file is invalid.
            if (m_streamFile.Length < HeaderByteLength)
            {
                Unload();
                return new LoadImportFileResult(LoadImportFileError.WrongFormat);
            }

            // Import the header information.
            readerBuffer = ReadBytes(HeaderByteLength);
            // The last header byte holds the checksum of the 93 bytes before it. The reads below
            // must account for exactly those bytes: version 1, name 16, ID 4, flow rate 4, flow
            // units 4, eight particle types 32, four analog types 16 and four analog units 16,
            // which totals 93.
            byte yStoredChecksum = readerBuffer.Buffer.GetByte(readerBuffer.Buffer.ByteCount - 1);
            byte yChecksum = CalculateChecksumFrom(readerBuffer.Buffer, 0, readerBuffer.Buffer.ByteCount - 1);
            if(yStoredChecksum != yChecksum)
            {
                Unload();
                return new LoadImportFileResult(LoadImportFileError.WrongFormat);
            }       

            // Read the file format version in the data file.
            byte yFileFormatVersion = readerBuffer.ReadByte();

            // Is the version in the data file supported?
            if (yFileFormatVersion > 10)
            {
                Unload();
                return new LoadImportFileResult(LoadImportFileError.FormatVersionNotSupported);
            }

            // The version byte is stored in tenths. A value of 10 becomes "1.0" and 7 becomes
            // "0.7".
            m_sFileFormatVersion = ExpressConvert.FloatToUsaNumericString((1.0f * yFileFormatVersion) / 10, "0.0");

            // Calculate record ocunt.
            m_iRecordCount = CalculateNumberOfDataRecords();

            // Adjust the write buffer size based on the total record count since we typically
            // perform many more writes when download data, so we need to try and minimize the write operations.
            if (m_iRecordCount > 1000)
            {
                // Large downloads get a bigger write buffer, one tenth of the record count. For
                // example, 5000 records give a buffer of 500. Smaller files keep the writer's
                // default.
                m_dataSetWriter.BufferSize = m_iRecordCount / 10;
            }

            // Read the header information and resolve it.
            string sInstrumentName = readerBuffer.ReadAsciiString(16).Trim();
            int iInstrumentID = readerBuffer.ReadInt32();
            float fFlowRate = readerBuffer.ReadSingle();
            string sFlowRateUnits = readerBuffer.ReadAsciiString(4).Trim();
            Units flowRateUnits;

            // Blank flow units fall back to cubic feet per minute.
            if (sFlowRateUnits.Length > 0)
            {
                flowRateUnits = new Units(sFlowRateUnits);
            }
            else
            {
                flowRateUnits = UnitTypes.CubicFeetPerMinute;
            }

            var iPrevParticleType = -1;
            var fPrev_ParticleChannelType = 0.0;
            var iParticleType = 0.0;
            var iNumberOfChannels = 0;
            string sStringType;
            // Merge haeder detettor info into backend data, particle density is determined after PropertyManager is initialized.
            var slstrParticleDensity = PropertyManager.Get("particle_density", 2.5).ToString();
            var sng_ParticleDensity = 0.0;

            // Each of the eight particle slots is a 4-character ASCII type. A slot that holds a
            // particle size enables all five derived channel kinds at the same index. Any other
            // slot disables them and sets DataTypes.None, so state left from an earlier Load never
            // carries over.
            for (int iI = 0; iI <= MaxParticleChannels - 1; iI++)
            {
                sStringType = readerBuffer.ReadAsciiString(4).Trim();

                if (DataType.IsParticleCount(sStringType))
                {
                    iNumberOfChannels++;
                    iParticleType = ExpressConvert.StringToFloat(sStringType, true);

                    InstrumentDataInputSettings descriptionChannel;

                    descriptionChannel = m_cumulativeParticleChannels[iI];
                    descriptionChannel.Enabled = true;
                    descriptionChannel.DataType = DataType.CreateAirborneParticleCountType(iParticleType);

                    descriptionChannel = m_cumulativeNormalizedParticleChannels[iI];
                    descriptionChannel.Enabled = true;
                    descriptionChannel.DataType = DataType.CreateAirborneNormalizedParticleCountType(iParticleType);

                    descriptionChannel = m_inputDifferentialParticleChannels[iI];
                    descriptionChannel.Enabled = true;
                    descriptionChannel.DataType = DataType.CreateDifferentialParticleCountType(iParticleType);

                    descriptionChannel = m_inputIAQMassConcentrationChannels[iI];
                    descriptionChannel.Enabled = true;
                    descriptionChannel.DataType = DataType.CreateIAQMassConcentrationType(iParticleType);

                    descriptionChannel = m_inputSummationParticleChannels[iI];
                    descriptionChannel.Enabled = true;
                    descriptionChannel.DataType = DataType.CreateSummationParticleCountType(iParticleType);

                    // The mass for a channel is computed when the next enabled channel is found,
                    // using the previous size as the lower bound and the current size as the upper
                    // bound. A disabled slot between them is skipped, so the pair spans only
                    // enabled channels.
                    if (iPrevParticleType > -1)
                    {
                        m_ParticleMass[iPrevParticleType] =
                            (double.TryParse(slstrParticleDensity, out sng_ParticleDensity)) ?
                            Math.CalcParticleMass(fPrev_ParticleChannelType, iParticleType, sng_ParticleDensity) :
                            Math.CalcParticleMass(fPrev_ParticleChannelType, iParticleType, 2.5);
                        iPrevParticleType = iI;
                        fPrev_ParticleChannelType = iParticleType;
                    }
                    else
                    {
                        iPrevParticleType = iI;
                        fPrev_ParticleChannelType = iParticleType;
                    }

                }
                else
                {
                    InstrumentDataInputSettings descriptionChannel;

                    descriptionChannel = m_cumulativeParticleChannels[iI];
                    descriptionChannel.Enabled = false;
                    descriptionChannel.DataType = DataTypes.None;

                    descriptionChannel = m_cumulativeNormalizedParticleChannels[iI];
                    descriptionChannel.Enabled = false;
                    descriptionChannel.DataType = DataTypes.None;

                    descriptionChannel = m_inputDifferentialParticleChannels[iI];
                    descriptionChannel.Enabled = false;
                    descriptionChannel.DataType = DataTypes.None;

                    descriptionChannel = m_inputIAQMassConcentrationChannels[iI];
                    descriptionChannel.Enabled = false;
                    descriptionChannel.DataType = DataTypes.None;

                    descriptionChannel = m_inputSummationParticleChannels[iI];
                    descriptionChannel.Enabled = false;
                    descriptionChannel.DataType = DataTypes.None;
                }
            }

            // The last enabled channel has no upper neighbour, so 0 is passed as its upper size.
            // When no channel is enabled, every mass stays 0.
            if (iPrevParticleType > -1)
            {
                m_ParticleMass[iPrevParticleType] =
                    (double.TryParse(slstrParticleDensity, out sng_ParticleDensity)) ?
                    Math.CalcParticleMass(fPrev_ParticleChannelType, 0, sng_ParticleDensity) :
                    Math.CalcParticleMass(fPrev_ParticleChannelType, 0, 2.5);
            }

            for (int iI = 0; iI <= MaxAnalogChannels - 1; iI++)
            {
                sStringType = readerBuffer.ReadAsciiString(4).Trim();

                InstrumentDataInputSettings descriptionChannel = m_analogChannels[iI];
                descriptionChannel.Enabled = true;
                descriptionChannel.DataType = new DataType(sStringType);

                // An analog channel stays disabled when its type is None or is not selectable. Its
                // value is still read from every record so the offsets stay aligned.
                if (descriptionChannel.DataType.Equals(DataTypes.None) || !descriptionChannel.DataType.IsSelectable())
                {
                    descriptionChannel.Enabled = false;
                }
            }

            // The unit block follows all four analog type strings, so it must be read after the
            // type loop. Reading them interleaved would shift the offsets.
            for (int iI = 0; iI <= MaxAnalogChannels - 1; iI++)
            {
                string sUnit = readerBuffer.ReadAsciiString(4).Trim();
                m_analogChannels[iI].Units = new Units(sUnit);
            }

            // Does the instrument already exist in the database?

            m_cfgInstrument = InstrumentServices.Items.GetItemById(iInstrumentID);

            // An instrument already in the database is reused as is, so the name and flow rate
            // from this header are applied only when the instrument is new.
            if (m_cfgInstrument is null)
            {
                // Set up the instumenbt object to be stored to the database later...
                m_cfgInstrument = new ConfigInstrument(iInstrumentID, sInstrumentName, InstrumentServices.MakeName(sInstrumentName), ConfigInstrument.NeverDownloadedDate, fFlowRate, flowRateUnits);
                // New instruments start with a ViewVolume of 100.
                m_cfgInstrument.ViewVolume = 100;
            }

            // The summation method is rolling when "summation_method_rolling" is true, otherwise
            // batch. Its volume and unit come from properties, with defaults of 1.0 cubic foot.
            // Its channel count is the number of enabled particle slots.
            Summation.SummationType enablesummationtype =
                (Summation.SummationType) Eval.IIf(PropertyManager.Get("summation_method_rolling", true), (int) Summation.SummationType.Rolling, (int) Summation.SummationType.Block);
            double dblsummationvolume = PropertyManager.Get("summation_volume", 1.0);
            int intsummationvolumeunit = (int) UnitTypeID.FeetCubed;
            intsummationvolumeunit = PropertyManager.Get("summation_volume_unit", intsummationvolumeunit);
            Units summationvolumeunits = new Units(UnitServices.TypeIDToTypeString((UnitTypeID) intsummationvolumeunit));

            m_SummationObj = new Summation(enablesummationtype, iNumberOfChannels, dblsummationvolume,
                                           summationvolumeunits);
        }
        catch (IOException ex)
        {
            Logging.DiagnosticServices.Log(ex);

            // Only the reference is cleared here, so IsLoaded reports false afterwards and no
            // end-of-collection statuses are written.
            m_streamFile = null;
            return new LoadImportFileResult(LoadImportFileError.FileFailure, ex.Message);

        }
        catch (Exception ex)
        {
            Logging.DiagnosticServices.Log(ex);
            // Any other failure, including a header read past the end, is reported as WrongFormat
            // after unloading.
            Unload();
            return new LoadImportFileResult(LoadImportFileError.WrongFormat, ex.Message);
        }

        return new LoadImportFileResult(LoadImportFileError.None);
    }

    /// <summary>
    /// Unloads a loaded import file. If already unloaded the method has no effect.
    /// </summary>
    public void Unload()
    {
        if (IsNotLoaded)
        {
            return;
        }

        // Write out null data records to mark the end of the data collections.
        if (m_dataSetWriter.DataSetsLastWrittenTo.Count > 0)
        {
            DataSetWriter writer = new DataSetWriter();
            foreach (CurrentData cd in m_dataSetWriter.DataSetsLastWrittenTo)
            {
                writer.CopySettingsFrom(cd);
                writer.WriteStatus(DataCollectionState.Stopped, m_dtLastTimestamp);
            }
            m_dataSetWriter.DataSetsLastWrittenTo.Clear();
        }

        try
        {
            m_streamFile.Close();
            m_streamFile.Dispose();
        }
        catch (Exception)
        {
            // Do nothing...
        }
        finally
        {
            m_streamFile = null;
        }
    }

    /// <summary>
    /// Gets a value indicating whether a file has been loaded or not.
    /// </summary>
    public bool IsLoaded
    {
        get
        {
            ThrowExceptionIfDisposed();
            return (m_streamFile is not null);
        }
    }

    /// <summary>
    /// Gets a value indicating whether a file has been loaded or not.
    /// </summary>
    public bool IsNotLoaded
    {
        get { return !IsLoaded; }
    }

    /// <summary>
    /// Gets the file format version encoded in the loaded file.
    /// </summary>
    public string VersionString
    {
        get
        {
            ThrowExceptionIfNotLoaded();
            return m_sFileFormatVersion;
        }
    }

    /// <summary>
    /// Gets the instrument configuration encoded in the loaded file.
    /// </summary>
    public ConfigInstrument InstrumentConfig
    {
        get
        {
            ThrowExceptionIfNotLoaded();
            return m_cfgInstrument;
        }
    }

    /// <summary>
    /// Gets the first timestamp imported. This value is updated after each call to the ImportNextRecord function.
    /// </summary>
    public DateTime FirstImportedTimestamp
    {
        get
        {
            ThrowExceptionIfNotLoaded();
            return m_dtFirstTimestamp;
        }
    }

    /// <summary>
    /// Gets the last timestamp imported. This value is updated after each call to the ImportNextRecord function.
    /// </summary>
    public DateTime LastImportedTimestamp
    {
        get
        {
            ThrowExceptionIfNotLoaded();
            return m_dtLastTimestamp;
        }
    }

    /// <summary>
    /// Gets the current record index. The index ranges from 0 to RecordCount - 1.
    /// </summary>
    public int RecordIndex
    {
        get
        {
            ThrowExceptionIfNotLoaded();
            return m_iRecordIndex;
        }
    }

    /// <summary>
    /// Gets the number of data records currently encoded in the loaded file.
    /// </summary>
    public int RecordCount
    {
        get
        {
            ThrowExceptionIfNotLoaded();
            return m_iRecordCount;
        }
    }

    /// <summary>
    /// Imports the next record encoded in the loaded file.
    /// <returns>Returns the result of the operation. See ImportFileRecordResult.</returns>
    /// </summary>
    public ImportFileRecordResult ImportNextRecord()
    {
        ThrowExceptionIfNotLoaded();
        if (m_iRecordIndex >= m_iRecordCount)
        {
            throw new InvalidOperationException("The end of the file has been reached. You cannot import anymore records.");
        }

        ByteBufferReader readerBuffer;
        InstrumentDataInputSettings settings;
        Status status;
        DateTime dtTimestamp;
        int iLocationID = 0;
        string sLocationName;
        double dblAccumVolume;
        double dblAccumTime;
        double dblParticleCount;
        short iFlags;
        short iFlags2;
        byte yChecksum;
        bool bEnabled;
        double sumSample;
        int summationresult = 0;

        try
        {
            // Do we need to wtite to the database the instrument settings? Since that data hasn't been stored yet...
            if (m_iRecordIndex <= 0)
            {
                // Final adjustments to the instrument configuration before saving it.
                m_cfgInstrument.LastDownload = DateTime.Now;

                if (InstrumentServices.Items.Contains(m_cfgInstrument.InstrumentID))
                {
                    InstrumentServices.Update(m_cfgInstrument.InstrumentID);
                }
                else
                {
                    InstrumentServices.Items.Add(m_cfgInstrument);
                }
            }

            // Be careful! We can access the file stream object directly...do not use the ReadByte methods or the byte count will be out-of-sync.
            if (m_streamFile.Length - m_streamFile.Position < DataRecordByteLength)
            {
                return new ImportFileRecordResult(ImportFileRecordError.CorruptedRecord);
            }

            // Calculate the record contents checksum and then compare it to the one read from the file.
            readerBuffer = ReadBytes(DataRecordByteLength);

            byte yStoredChecksum = readerBuffer.Buffer.GetByte(readerBuffer.Buffer.ByteCount - 1);
            yChecksum = CalculateChecksumFrom(readerBuffer.Buffer, 0, readerBuffer.Buffer.ByteCount - 1);

            // Is the checksum result a mismatch?
            if (yStoredChecksum != yChecksum)
            {
                return new ImportFileRecordResult(ImportFileRecordError.CorruptedRecord);
            }

            // Read the time value from the file and convert it to a date/time value.
            dtTimestamp = ExpressConvert.IntToDateTime(readerBuffer.ReadInt32());

            // Get state flag.
            yChecksum = readerBuffer.ReadByte();
            yChecksum &= 0xEF; // filter off the battery flag from the statue (bit 5)
            yChecksum &= 0xDF; // filter off the pump stop flag from the status (bit 6)
            status = new Status(yChecksum);      

            // Read in the location ID and try to resolve it.

            // Read in the packet struct member Flashcounter.
            iFlags = readerBuffer.ReadInt16();
            sLocationName = readerBuffer.ReadAsciiString(8).Trim();

            // Perform any location name synchronizations if nessecary.
            if (!m_locationNameSyncTable.TryGetValue(sLocationName, out iLocationID))
            {
                iLocationID = -1;
                foreach (ConfigLocation loc in LocationServices.Items)
                {
                    if (loc.NameShort.Equals(sLocationName))
                    {
                        iLocationID = loc.ID;
                        m_locationNameSyncTable.Add(sLocationName, iLocationID);
                        break;
                    }
                }

                // Could not found the given location?
                if (iLocationID == -1)
                {
                    // Invoke a call to the application to get the user to sync this location
                    // to a known location or to ignore it.
                    EventArgsDownloadLocationUnknown args = new EventArgsDownloadLocationUnknown(sLocationName, iFlags);
                    m_delUnknownLocationHandler(this, args);

                    // Was the user asking to synchronize to another location?
                    if (args.SyncLocationEnabled)
                    {
                        if (LocationServices.Items[args.SyncToLocationId] is not null)
                        {
                            iLocationID = args.SyncToLocationId;
                        }
                    }
                    // A skipped name, or a sync target that does not exist, is stored as -1, so
                    // later records with that name fail as UnknownLocation without asking again.
                    m_locationNameSyncTable.Add(sLocationName, iLocationID);
                }
            }
            // Did we find a location for this record?
            if (LocationServices.Items[iLocationID] is null)
            {
                return new ImportFileRecordResult(ImportFileRecordError.UnknownLocation);
            }

            // If we just changed locations, make sure its conditions are reflected in the timeline.
            if ((m_dataSetWriter.DataSetsLastWrittenTo.Count > 0) && (m_dataSetWriter.LocationID != iLocationID))
            {
                DataSetWriter writer = new DataSetWriter();
                foreach (CurrentData cd in m_dataSetWriter.DataSetsLastWrittenTo)
                {
                    writer.CopySettingsFrom(cd);
                    writer.WriteStatus(DataCollectionState.Stopped, m_dtLastTimestamp);
                }
                m_dataSetWriter.DataSetsLastWrittenTo.Clear();
            }

            // Record date/times to be exposed as a public property.
            if (m_dtFirstTimestamp.Equals(DateTime.MinValue))
            {
                m_dtFirstTimestamp = dtTimestamp;
            }

            m_dtLastTimestamp = dtTimestamp;

            m_dataSetWriter.DataCollectionType = DataCollectionTypes.Downloaded;
            m_dataSetWriter.InstrumentID = m_cfgInstrument.InstrumentID;
            m_dataSetWriter.LocationID = iLocationID;
            m_dataSetWriter.InstrumentChannel = 0;
            m_dataSetWriter.AggregateType = AggregateFunctionTypes.None;
            m_dataSetWriter.VirtualFlag = false;

            m_dataSetWriter.DataType = DataTypes.SampleTime;
            m_dataSetWriter.Units = UnitTypes.Seconds;
            // If a sample time already exists at this timestamp, the whole record is skipped. The
            // full 70 bytes were already consumed, so the stream stays aligned for the next
            // record. The first and last timestamps above have already been updated for it.
            if (m_dataSetWriter.HasDataPoint(dtTimestamp))
            {
                // No need to overwrite a data point if it already exists in the system...
                return new ImportFileRecordResult(ImportFileRecordError.None); // This case is not a "problem!"
            }
            dblAccumTime = readerBuffer.ReadInt32(); 
            m_dataSetWriter.WriteDataPoint(new DataPoint(dblAccumTime, dtTimestamp, status), false);

            // Import the total flow rate value as a data record. Go ahead and calculate the total flow volume from the total flow rate and domain interval change.
            /******************************************************************************************************/
            // TO SIMPLIFY, WE WILL ASSUMED THAT THE AIRFLOW VALUE REMAINS CONSTANT AND IS THE SAME VALUE AS THE CURRENT FLOW VALUE PROVIDED BY THE ADMIN.
            //              THE ACTUAL FLOW VALUE IS PROVIDED IN THE FILE BUT IT DOES NOT MATCH THE APEX RECORDED VALUES. SO, GO WITH THE APEX VALUES.
            // THE BELOW ASSUMPTION HOLDS TRUE BECAUSE YOU CAN ONLY CHANGE THE FLOW RATE BETWEEN 
            // DOWNLOADS BY COMING BACK TO THE CONFIGURE INSTRUMENTS WIZARD AND UPDATING IT.
            /******************************************************************************************************/
            dblAccumVolume = 0.0;
            // Volume comes from the configured flow rate, not from the file. For example, 60 s is
            // 1 minute, and at 1.0 cfm that gives 1 ft3. With no flow rate the volume stays 0, and
            // no normalized or mass values are written.
            if (m_cfgInstrument.FlowRate > float.Epsilon)
            {
                // Accum time Value is in seconds. Convert the accum time value, which is in seconds, to minutes and then multiply it by the cfm.
                dblAccumTime = UnitServices.Convert(dblAccumTime, m_dataSetWriter.Units, UnitTypes.Minutes);
                dblAccumVolume = dblAccumTime * UnitServices.Convert(m_cfgInstrument.FlowRate, m_cfgInstrument.FlowRateUnits, UnitTypes.CubicFeetPerMinute);

                m_dataSetWriter.DataType = DataTypes.SampleVolume;
                m_dataSetWriter.Units = UnitTypes.FeetCubed;
                m_dataSetWriter.VirtualFlag = true;
                m_dataSetWriter.WriteDataPoint(new DataPoint(dblAccumVolume, dtTimestamp, status), false);
            }

            // Import the flags and so on...
            iFlags = (short) readerBuffer.ReadByte();
            iFlags2 = (short) readerBuffer.ReadByte();

            int iPrevCountValue = -1;
            int iPrevIndex = -1;
            int iPrevDiffCountValue = 0;

            // Go through each particle count channel and extract any readings for it...
            for (int iI = 0; iI <= MaxParticleChannels - 1; iI++)
            {
                // Each flag bit enables one channel, least significant bit first for channel 0.
                bEnabled = (iFlags & 0x01) == 1;
                iFlags = ExpressConvert.ShiftRightInt(iFlags, 1);

                // The count is read for every slot, enabled or not, so the buffer offset always
                // advances by 4 bytes.
                iPrevDiffCountValue = readerBuffer.ReadInt32();

                // If the probe is enabled, ensure the status is correct and extract the
                // particle count and normalized particle count values...
                settings = m_cumulativeParticleChannels[iI];

                if (settings.Enabled)
                {
                    settings.CopySettingsTo(m_dataSetWriter);
                    m_dataSetWriter.LocationID = iLocationID;

                    if (bEnabled)
                    {
                        m_dataSetWriter.WriteDataPoint(new DataPoint((1.0*iPrevDiffCountValue) , dtTimestamp, status), false);

                        // The differential for the previous enabled channel is its cumulative
                        // count minus this channel's count. For example, cumulative counts of
                        // 1000, 400 and 50 give differentials of 600, 350 and 50, where the last
                        // one comes from the step after the loop.
                        if (iPrevCountValue > -1)
                        {
                            m_inputDifferentialParticleChannels[iPrevIndex].CopySettingsTo(m_dataSetWriter);
                            m_dataSetWriter.LocationID = iLocationID;
                            m_dataSetWriter.WriteDataPoint(new DataPoint((1.0 * (iPrevCountValue - iPrevDiffCountValue)), dtTimestamp, status), false);
                            iPrevCountValue = iPrevDiffCountValue;
                            iPrevIndex = iI;
                        }
                        else
                        {
                            iPrevCountValue = iPrevDiffCountValue;
                            iPrevIndex = iI;
                        }

                        // The summation uses the raw cumulative count with the sample volume. A
                        // value is written only when Add reports that an interval has completed.
                        if (m_SummationObj != null)
                        {
                            // Accumulate particle data for summation and send a summation result if it reaches the data interval
                            if (m_SummationObj.Add(iI, iPrevDiffCountValue, dblAccumVolume, dtTimestamp, ref summationresult))
                            {
                                m_inputSummationParticleChannels[iI].CopySettingsTo(m_dataSetWriter);
                                m_dataSetWriter.LocationID = iLocationID;
                                m_dataSetWriter.WriteDataPoint(new DataPoint((1.0 * summationresult), dtTimestamp, status), false);
                                summationresult = 0;
                            }
                        }                       
                    }

                    settings = m_cumulativeNormalizedParticleChannels[iI];
                    settings.CopySettingsTo(m_dataSetWriter);
                    m_dataSetWriter.LocationID = iLocationID;
                    if (bEnabled && dblAccumVolume > double.Epsilon)
                    {
                        // The normalized value is counts per cubic foot. For example, 500 counts
                        // in 0.5 ft3 gives 1000. It is then converted to counts per cubic metre
                        // and multiplied by the channel mass to give µg/m3.
                        dblParticleCount = iPrevDiffCountValue / dblAccumVolume;
                        m_dataSetWriter.WriteDataPoint(new DataPoint(dblParticleCount, dtTimestamp, status), false);

                        // Convert the units to count/m3
                        double dconvertedParticles = UnitServices.Convert(dblParticleCount,
                                                                              m_dataSetWriter.Units,
                                                                              UnitTypes.ParticlesPerCubicMeter);

                        // Convert count/m3 to ug/m3
                        double dblconcentration = (m_ParticleMass[iI] * dconvertedParticles);

                        m_inputIAQMassConcentrationChannels[iI].CopySettingsTo(m_dataSetWriter);
                        m_dataSetWriter.LocationID = iLocationID;
                        m_dataSetWriter.WriteDataPoint(new DataPoint(dblconcentration, dtTimestamp, status), false);
                    }
                }
            }
            // The last enabled channel has no larger neighbour, so its differential equals its
            // cumulative count.
            if (iPrevCountValue > -1)
            {
                m_inputDifferentialParticleChannels[iPrevIndex].CopySettingsTo(m_dataSetWriter);
                m_dataSetWriter.LocationID = iLocationID;
                m_dataSetWriter.WriteDataPoint(new DataPoint((1.0 * (iPrevCountValue)), dtTimestamp, status), false);
            }
            // Import all the analog variable values.
            for (int iI = 0; iI <= MaxAnalogChannels - 1; iI++)
            {
                bEnabled = (iFlags2 & 0x01) == 1;
                iFlags2 = ExpressConvert.ShiftRightInt(iFlags2, 1);

                // All four analog floats are read on every record so the trailing checksum byte
                // lines up.
                sumSample = (float)readerBuffer.ReadSingle();  
                settings = m_analogChannels[iI];

                if (settings.Enabled)
                {
                    settings.CopySettingsTo(m_dataSetWriter);
                    m_dataSetWriter.LocationID = iLocationID;

                    if (bEnabled)
                    {
                        m_dataSetWriter.WriteDataPoint(new DataPoint(sumSample, dtTimestamp, status), false);
                    }
                }
            }
        }
        catch (IOException ex)
        {
            m_streamFile = null;
            Logging.DiagnosticServices.Log(ex);
            return new ImportFileRecordResult(ImportFileRecordError.FileReadFailure, ex.Message);
        }
        catch (Exception ex)
        {
            Logging.DiagnosticServices.Log(ex);
            return new ImportFileRecordResult(ImportFileRecordError.CorruptedRecord, ex.Message);
        }
        finally
        {
            // The index advances even on early returns and failures, so every call moves on to the
            // next record.
            m_iRecordIndex++;
        }

        return new ImportFileRecordResult(ImportFileRecordError.None);
    }

    //*********************************************************************************************

    public void InsertCurrentBuffer()
    {
        // Buffered data points reach the database only when this is called.
        m_dataSetWriter?.InsertCurrentBuffer();
    }

    //*********************************************************************************************
    // IDISPOSABLE INTERFACE
    //*********************************************************************************************

    /// <summary>
    /// Gets a value indicating whether the object has been disposed.
    /// </summary>
    public bool WasDisposed
    {
        get { return m_bWasDisposed; }
    }
	
    /// <summary>
    /// Indicates that a resource is no longer need and can be freed.
    /// </summary>
    public void Dispose()
    {
        if (m_bWasDisposed)
        {
            return; // Dispose should be able to called more than once!
        }

        Unload();
        m_bWasDisposed = true;
    }

    /// <summary>
    /// Checks if the object has been disposed and thorws an exception if it has been, otherwise it simply retusn.
    /// </summary>
    private void ThrowExceptionIfDisposed()
    {
        if (m_bWasDisposed)
        {
            throw new ObjectDisposedException(GetType().FullName);
        }
    }

    /// <summary>
    /// Checks if no files has been loaded via the Load method and throws and exception if none was loaded, otherwise it simply retusn.
    /// </summary>
    private void ThrowExceptionIfNotLoaded()
    {
        if (IsNotLoaded)
        {
            throw new InvalidOperationException("The importer cannot perform operations until a file has been loaded.");
        }
    }

    /// <summary>
    /// Reads an nubmer of bytes from the file stream and returns the bytes read.
    /// The file stream is advanced by the number of bytes requested to be read.
    /// </summary>
    /// <param name="iByteCount">Specifies the number of bytes to read.</param>
    /// <exception cref="System.IO.IOException">An I/O error has occurred.</exception>
    private ByteBufferReader ReadBytes(int iByteCount)
    {
        ThrowExceptionIfNotLoaded();
        // A request longer than the bytes left in the file throws ArgumentOutOfRangeException, so
        // a partial buffer is never returned.
        if (iByteCount < 1 || iByteCount > (m_streamFile.Length - m_streamFile.Position))
        {
            throw new ArgumentOutOfRangeException(nameof(iByteCount));
        }

        ByteBuffer bufferBytes = new ByteBuffer();
        for(; iByteCount > 0; iByteCount--)
        {
            var iByteRead = m_streamFile.ReadByte();
            bufferBytes.Append((byte)iByteRead);
        }
        return new ByteBufferReader(bufferBytes);
    }

    /// <summary>
    /// Calculates the number of data records currently encoded in the loaded file.
    /// <exception cref="System.InvalidOperationException">The function is called when no file had
    /// been loaded. You must first call the Load function and check if the LoadImportFileResult.Success value
    /// is True to confirm the file is loaded.</exception>
    /// </summary>
    private int CalculateNumberOfDataRecords()
    {
        ThrowExceptionIfNotLoaded();
        long iLength = m_streamFile.Length - HeaderByteLength;
        // Any trailing partial record still counts. For example, a file of 94 + 2*70 + 10 = 244
        // bytes gives 150 / 70 = 2 remainder 10, so 3 records. The third record then fails the
        // remaining-length check in ImportNextRecord and is reported as CorruptedRecord.
        int iRecordCount = (int) (iLength/DataRecordByteLength);
        if (iLength % DataRecordByteLength != 0)
        {
            iRecordCount++;
        }
        return iRecordCount;
    }

    /// <summary>
    /// Calculates the file header checksum.
    /// </summary>
    private byte CalculateChecksumFrom(BaseByteBuffer buffer, int iIndex, int iCount)
    {
        if (buffer is null)
        {
            throw new ArgumentNullException(nameof(buffer));
        }

        byte yChecksum = 0;
        // This sums bytes iIndex through iCount - 1. With iIndex 0, iCount acts as an exclusive
        // end, so callers pass ByteCount - 1 to leave the stored checksum byte out of the sum.
        for(; iIndex <= iCount - 1; iIndex++)
        {
            // Byte addition wraps modulo 256, so the checksum is the low byte of the sum. For
            // example, 200 + 100 gives 44.
            yChecksum += buffer.GetByte(iIndex);
        }
        return yChecksum;
    }
}
