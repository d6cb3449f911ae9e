/*
 * Defines the socket message vocabulary and the delegates used for sample and status events. The
 * group enum names the subject area, the type enum separates get, set and broadcast, and the
 * command enum lists instrument actions. Every member has an explicit number, so reordering
 * members keeps their values but renumbering changes them.
 */
using ApexZDriver.Communication;
using ApexZDriver.v200.Concretes;
using System.Collections.Generic;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;

namespace LORLEDOR.Communication.Socket
{
    /// <summary>
    /// Undefined is zero, so a default-initialized group reads as Undefined.
    /// </summary>
    public enum SocketMessageGroup
    {
        Undefined = 0,
        Calibration = 1,
        HistoricalData = 2,
        Instrument = 3,
        Location = 4,
        Recipe = 5,
        Settings = 6,
        Users = 7,
        Command = 8,
        Status = 9,
        RealTimeData = 10,
        InstrumentStatusChanged = 11,
        MessageProtocol = 12,
        SampleSettings = 13,
        CalibrationSettings = 14,
        LocationSettings = 15,
        InitialSettings = 16,
    }

    public enum SocketMessageType
    {
        Get = 0,
        Set = 1,
        Broadcast = 2,
    }

    public enum SocketMessageCommand
    {
        /// <summary>
        /// ClearDataBuffer is zero, so a default-initialized command value means ClearDataBuffer.
        /// </summary>
        ClearDataBuffer = 0,
        EnableRemoteControl = 1,
        EnableLocalControl = 2,
        TurnOnPump = 3,
        StopPump = 4,
        ExternalStartCounter = 5,
        InstrumentStart = 6,
        InstrumentStop = 7,
        SetRealTimeClock = 8,
        ManifoldController = 9,
        RemoteActiveCount = 10,
        InstrumentUnPause = 11,
        InstrumentLocationValidationStart = 12,
        InstrumentLocationValidationStop = 13,
        InstrumentDataValidationStart = 14,
        InstrumentDataValidationStop = 15,
        SetBootloadMode = 16,
    }

    public delegate void NewSampleEvent(IDeviceRecord record);
    /// <summary>
    /// A status change arrives as a name-to-value dictionary, while a sample arrives as a typed
    /// IDeviceRecord.
    /// </summary>
    public delegate void NewStatusChangedEvent(Dictionary<string, object> record);

}
