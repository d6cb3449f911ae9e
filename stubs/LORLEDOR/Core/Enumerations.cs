// Stands in for the enumerations of the absent LORLEDOR.Core library, written from their callers
// (005, 009, 015, 017, 025, 026, 032). Where callers spell one value several ways, each spelling
// is carried; spellings that mean the same level share its value.
namespace LORLEDOR.Core
{
    /// <summary>
    /// Severity of a log entry, lowest first; a logger writes entries at or above its level.
    /// </summary>
    public enum LogType
    {
        Debug = 0,
        Info = 1,
        INFO = Info,
        Warning = 2,
        WARNING = Warning,
        WARN = Warning,
        Error = 3,
        ERROR = Error,
    }

    /// <summary>
    /// Names of the service messages; the Type of a ServiceMessage carries one of these names.
    /// </summary>
    public enum MessageType
    {
        None,
        Unknown,
        UNKNOWN,
        DATA,
        SAMPLE,
        SUBSCRIPTION,
        SYNCHRONIZATION,
        WelcomeNotification,
        DeviceList,
        InstrumentList,
        ProtocolList,
        AddConnection,
        ConnectionAdded,
        AddInstrument,
        InstrumentAdded,
        GetConnections,
        GetInstruments,
        InstrumentDiscovery,
        GetNodeName,
        UpdateNodeName,
        InstrumentCommand,
        RecordCount,
        Records,
        RemoveConnection,
        RemoveInstrument,
        SampleReceived,
        StartInstrument,
        StopInstrument,
        StartInstrumentCacheDownload,
        UpdateConnection,
        UpdateInstrument,
        UpdateInstrumentClock,
        UpdateSettings,
        UpdateStatus,
    }

    /// <summary>
    /// Quality of a channel reading.
    /// </summary>
    public enum DataQuality
    {
        Good,
        Uncertain,
        Bad,
    }

    /// <summary>
    /// How a sample was obtained.
    /// </summary>
    public enum SampleType
    {
        Streaming,
        Buffered,
    }

    /// <summary>
    /// Kinds of connection an instrument can sit on; both spellings the callers use are carried.
    /// </summary>
    public enum ConnectionTypes
    {
        USB,
        VeriWell,
        DCON_SERIAL,
        IcpDasDconSerial = DCON_SERIAL,
        DCON_TCP,
        IcpDasDcon = DCON_TCP,
        MODBUS_SERIAL,
        MODBUS_SERIAL_PORT,
        MODBUS_TCP,
        SOCKET_SERIAL,
        SOCKET_TCP,
        WEBSOCKET = SOCKET_TCP,
        WebSocket = SOCKET_TCP,
    }

    /// <summary>
    /// Kinds of instrument the controller builds points for.
    /// </summary>
    public enum InstrumentType
    {
        ImportedData,
        ApexZ,
    }
}
