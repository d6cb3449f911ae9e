using ApexZDriver.Communication;
using System;
using ApexZDriver.v200.Concretes;
using LORLEDOR.Core;
using System.Collections.Generic;
using LORLEDOR.DataStructures;

namespace LORLEDOR.Communication.Socket.Interfaces
{
    /// <summary>
    /// A translator connects one instrument firmware version to the common calls below and must be
    /// loaded with LoadSettings before other calls.
    /// </summary>
    public interface IApexZDriverTranslator : IDisposable
    {
        /// <summary>Loads the settings.</summary>
        /// <param name="instrument">The instrument.</param>
        /// <param name="timeout">The timeout. This value is added to any pre-existing timeouts.</param>
        void LoadSettings(IApexZInstrumentBase instrument, int timeout);
        
        /// <summary>
        /// Gets the properties.
        /// </summary>
        /// <param name="settings"></param>
        /// <returns></returns>
        Dictionary<string, object> GetProperties(IList<string> settings);


        /// <summary>
        /// The page number starts at 1. A null date or location list means no filter on that field.
        /// </summary>
        List<IDeviceRecord> GetHistoricRecords(int page = 1, int pageSize = 1000,
            DateTime? startDateTime = null, DateTime? endDateTime = null,
            List<int> locations = null, bool enableJsonExceptions = false);
        int GetHistoricRecordCount(DateTime? startDateTime = null, DateTime? endDateTime = null, List<int> locations = null, bool enableJsonExceptions = false);

        Dictionary<string, object> GetDataBufferStats(bool enableJsonExceptions = false);

        /// <summary>
        /// Sets the default setting.
        /// </summary>
        /// <param name="location">The location.</param>
        /// <returns></returns>
        bool SetDefaultSetting(int location);

        /// <summary>
        /// Sets the properties.
        /// </summary>
        /// <param name="settings">The settings.</param>
        /// <returns></returns>
        IDictionary<ISetting, bool> SetProperties(IEnumerable<ISetting> settings, Type retryExcludedException = null);

        /// <summary>
        /// Sets the group property.
        /// </summary>
        /// <param name="groupName">Name of the group.</param>
        /// <param name="settings">The settings.</param>
        /// <returns></returns>
        bool SetGroupProperty(string groupName, IEnumerable<ISetting> settings);

        /// <summary>
        /// Sets the property.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        /// <param name="value">The value.</param>
        /// <returns></returns>
        bool SetProperty(string propertyName, string value);

        /// <summary>
        /// Sends the command.
        /// </summary>
        /// <param name="command">The command.</param>
        /// <param name="value">The value. NULL if not required</param>
        /// <returns>Bool indicated if sucessfull</returns>
        bool SendCommand(string command, object value);

        event NewSampleEvent OnNewSample;

        event NewStatusChangedEvent OnStatusChanged;
    }
}
