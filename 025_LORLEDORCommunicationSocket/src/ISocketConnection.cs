/*
 * Declares the socket connection contract: reading and writing properties, sending commands,
 * reading buffer statistics, paging through historic records and raising sample and status events.
 * Apart from SetGroupProperty and LoadSettings, its members match IApexZDriverTranslator's.
 */
using ApexZDriver.Communication;
using System;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;
using System.Collections.Generic;

namespace LORLEDOR.Communication.Socket
{

    public interface ISocketConnection : ICommunicationConnection, IDisposable
    {
        Dictionary<string, object> GetProperties(IList<string> settings);
        bool SetDefaultSetting(int location = 1);
        bool SetProperty(string propertyName, string value);
        /// <summary>
        /// The result maps each setting to its own success flag.
        /// </summary>
        IDictionary<ISetting, bool> SetProperties(IEnumerable<ISetting> settings, System.Type retryExcludedException = null);
        bool SendCommand(string commandName, object value = null);
        Dictionary<string, object> GetDataBufferStats(bool enableJsonExceptions = false);
        /// <summary>
        /// By default this reads page 1 with 1000 records per page; the dates and locations default
        /// to null.
        /// </summary>
        List<IDeviceRecord> GetHistoricRecords(int page = 1, int pageSize = 1000, DateTime? startDateTime = null, DateTime? endDateTime = null,
            List<int> locations = null, bool enableJsonExceptions = false);
        int GetHistoricRecordCount(DateTime? startDateTime = null, DateTime? endDateTime = null, List<int> locations = null, bool enableJsonExceptions = false);


        event NewSampleEvent OnNewSample;
        event NewStatusChangedEvent OnStatusChanged;
    }
}
