using LORLEDOR.Communication.Socket;
using LORLEDOR.DataStructures;
using System;
using System.Collections.Generic;

namespace LORLEDOR.Instrument.Driver.Socket_v001
{
    /// <summary>
    /// A driver for ApexZ units reached over a websocket: the common driver calls plus the
    /// instrument's buffer, location, remote mode and clock calls, and its sample and status events.
    /// </summary>
    public interface IApexZDriver : IDriver
    {
        event NewSampleEvent OnNewSample;
        event NewStatusChangedEvent OnStatusChanged;

        List<IDeviceRecord> GetHistoricData(int page = 1, int pageSize = 1000, DateTime? startDateTime = null, DateTime? endDateTime = null, List<int> locations = null, bool enableJsonExceptions = false);
        int GetHistoricDataCount(DateTime? startDateTime = null, DateTime? endDateTime = null, List<int> locations = null, bool enableJsonExceptions = false);
        Dictionary<string, object> GetDataBufferStats(bool enableJsonExceptions = false);
        void SetLocation(int value);
        bool SetRemoteMode(bool value);
        DateTimeOffset? UpdateClock(Type retryExcludedException = null);
        void Unsubscribe();
    }
}
