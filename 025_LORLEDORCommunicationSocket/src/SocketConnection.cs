/*
 * Holds the common socket-connection logic: it parses connection settings from key/value pairs,
 * reads default timeouts from the application configuration, and routes each property, record,
 * command and settings call through a version-specific translator. The public operations share one
 * pattern. Each connects lazily when no connection is held and calls the translator while holding
 * connectionLock, so only one exchange runs at a time. On any exception it closes and drops the
 * connection before rethrowing, so the next call reconnects from scratch. Subclasses provide
 * Connect, assign connection and ApexZDriverTranslator, and raise sample and status events through
 * the two protected notify helpers.
 */
using ApexZDriver.Communication;
using ApexZDriver.Communication.Concretes;
using ApexZDriver.Instrument.JsonInterfaces;
using LORLEDOR.Communication.Socket.Concretes;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using System.IO;
using System.Net;
using System.Runtime.Serialization;
using System.Xml;

namespace LORLEDOR.Communication.Socket
{
    public abstract class SocketConnection : CommunicationConnection
    {
        /// <summary>
        /// Set only by a successful LoadConnection; Connect in a subclass reads IP, Port and
        /// Timeout from it.
        /// </summary>
        protected ConnectionSettings settings;
        protected IApexZInstrumentBase connection;
        public Interfaces.IApexZDriverTranslator ApexZDriverTranslator;

        /// <summary>
        /// Guards connection and every translator call; WebSocketConnection.Connect rechecks
        /// connection under this lock because the lazy null checks are made outside it.
        /// </summary>
        protected readonly object connectionLock = new object();
        protected readonly object disposeLock = new object();
        public bool connected;
        public int ConnectionTimeOut;
        public int ConnectionTimeoutAdjustment;
        public event NewSampleEvent OnNewSample;
        public event NewStatusChangedEvent OnStatusChanged;

        public SocketConnection()
        {
            // A missing key becomes an empty string, so TryParse fails; on failure TryParse leaves
            // ConnectionTimeoutAdjustment at 0, which means no adjustment.
            Int32.TryParse(ConfigurationManager.AppSettings["LORLEDOR.WebSocket.TimeoutAdjustment"] ?? "", out ConnectionTimeoutAdjustment);
            // A missing or non-numeric DefaultTimeout falls back to 4000 ms.
            if (!Int32.TryParse(ConfigurationManager.AppSettings["LORLEDOR.WebSocket.DefaultTimeout"] ?? "", out ConnectionTimeOut))
            {
                ConnectionTimeOut = 4000;
            }
        }

        /// <summary>
        /// Serializable endpoint description; Load and GetMemoryStream share one static
        /// DataContractSerializer.
        /// </summary>
        public class ConnectionSettings
        {
            [DataMember]
            public string IP { get; set; }

            [DataMember]
            public ushort Port { get; set; }

            [DataMember]
            public ushort Timeout { get; set; }

            private static readonly DataContractSerializer Serializer = new DataContractSerializer(typeof(ConnectionSettings));

            public static ConnectionSettings Load(XmlReader settings)
            {
                // The as-cast returns null instead of throwing when the reader yields some other
                // object type.
                return Serializer.ReadObject(settings) as ConnectionSettings;
            }

            public MemoryStream GetMemoryStream()
            {
                var ms = new MemoryStream();
                Serializer.WriteObject(ms, this);
                // Rewinding to the start lets the caller read the serialized XML straight away;
                // the caller owns the stream and must dispose it.
                ms.Seek(0, SeekOrigin.Begin);
                return ms;
            }
        }

        /// <summary>
        /// Keys are upper-cased, so matching ignores case, and unknown keys are skipped. A later
        /// duplicate overwrites an earlier one. Because TryParse writes its default on failure, a
        /// bad later value resets the field: PORT=502 followed by PORT=abc leaves port at 0. A null
        /// list returns false without touching state, and a failed load keeps any previous
        /// settings.
        /// </summary>
        public override bool LoadConnection(ConnectionTypes type, IEnumerable<KeyValuePair<string, string>> settings)
        {
            IPAddress ip = null;
            ushort port = 0;
            ushort timeout = 0;
            var id = default(Guid);
            string name = null;
            var success = false;

            if (settings == null)
                return success;
            foreach (var setting in settings)
            {
                switch (setting.Key.ToUpper())
                {
                    case "IPADDRESS":
                    case "IP ADDRESS":
                        IPAddress.TryParse(setting.Value, out ip);
                        break;

                    case "PORT":
                        ushort.TryParse(setting.Value, out port);
                        break;

                    case "TIMEOUT":
                        ushort.TryParse(setting.Value, out timeout);
                        break;

                    case "NAME":
                        name = setting.Value;
                        break;

                    case "ID":
                        Guid.TryParse(setting.Value, out id);
                        break;
                }
            }

            // Both an address and a non-zero port are required; name and id may be absent, which
            // leaves them as null and Guid.Empty.
            if (ip != null && !ip.Equals(default(IPAddress)) &&
                port > 0)
            {

                // A missing or zero timeout becomes 2000 ms, so Timeout is never 0 after a
                // successful load.
                this.settings = new ConnectionSettings
                {
                    IP = ip.ToString(),
                    Port = port,
                    Timeout = timeout == 0 ? (ushort)2000 : timeout
                };
                // The connection description is updated only on success; ComPort is cleared
                // because this is a network connection.
                ConnectionStructure.Name = name;
                ConnectionStructure.Id = id;
                ConnectionStructure.IPAddress = ip.ToString();
                ConnectionStructure.Port = port.ToString();
                ConnectionStructure.ComPort = null;
                ConnectionStructure.ConnectionType = type;
                success = true;
            }
            return success;
        }

        /// <summary>
        /// Reconnects on demand and throws TimeoutException, naming the stored IP and port, if
        /// Connect still leaves no connection.
        /// </summary>
        public Dictionary<string, object> GetProperties(IList<string> settings)
        {
            if (connection == null)
            {
                Connect();
                if (connection == null)
                {
                    throw new TimeoutException(string.Format("A Timeout occured while trying to make a connection to {0}:{1}.", this.settings.IP, this.settings.Port));
                }
            }

            try
            {
                lock (connectionLock)
                {
                    return ApexZDriverTranslator.GetProperties(settings);
                }
            }
            catch (Exception)
            {
                try
                {
                    // Any failure in the exchange tears the connection down; errors while closing
                    // are swallowed, so the caller sees the original exception.
                    connection.Close(true, true, false);
                    connected = false;
                }
                catch
                {
                    //ignored
                }
                // Clearing the reference makes the next call go through Connect again, and throw;
                // keeps the original stack trace.
                connection = null;
                throw;
            }
        }

        /// <summary>
        /// Unlike GetProperties, this goes to the translator without rechecking connection after
        /// Connect; page and pageSize default to 1 and 1000 and are passed through unchanged.
        /// </summary>
        public List<IDeviceRecord> GetHistoricRecords(int page = 1, int pageSize = 1000, DateTime? startDateTime = null, DateTime? endDateTime = null, List<int> locations = null, bool enableJsonExceptions = false)
        {
            if (connection == null)
            {
                Connect();
            }

            try
            {
                lock (connectionLock)
                {
                    return ApexZDriverTranslator.GetHistoricRecords(page, pageSize, startDateTime, endDateTime, locations, enableJsonExceptions);
                }
            }
            catch (Exception)
            {
                try
                {
                    connection.Close(true, true, false);
                    connected = false;
                }
                catch
                {
                    //ignored
                }
                connection = null;
                throw;
            }
        }

        /// <summary>
        /// Follows the same lazy connect and failure reset as GetHistoricRecords; null dates and
        /// locations go to the translator unchanged.
        /// </summary>
        public int GetHistoricRecordCount(DateTime? startDateTime = null, DateTime? endDateTime = null, List<int> locations = null, bool enableJsonExceptions = false)
        {
            if (connection == null)
            {
                Connect();
            }

            try
            {
                lock (connectionLock)
                {
                    return ApexZDriverTranslator.GetHistoricRecordCount(startDateTime, endDateTime, locations, enableJsonExceptions);
                }
            }
            catch (Exception)
            {
                try
                {
                    connection.Close(true, true, false);
                    connected = false;
                }
                catch
                {
                    //ignored
                }
                connection = null;
                throw;
            }
        }

        /// <summary>
        /// Follows the same lazy connect and failure reset, and returns the translator's dictionary
        /// as is.
        /// </summary>
        public Dictionary<string, object> GetDataBufferStats(bool enableJsonExceptions = false)
        {
            if (connection == null)
            {
                Connect();
            }

            try
            {
                lock (connectionLock)
                {

                    return ApexZDriverTranslator.GetDataBufferStats(enableJsonExceptions);

                }
            }
            catch (Exception)
            {
                try
                {
                    connection.Close(true, true, false);
                    connected = false;
                }
                catch
                {
                    //ignored
                }
                connection = null;
                throw;
            }
        }

        /// <summary>
        /// Throws TimeoutException like GetProperties when no connection can be made; the location
        /// number goes straight to the translator.
        /// </summary>
        public bool SetDefaultSetting(int location)
        {
            if (connection == null)
            {
                Connect();
                if (connection == null)
                {
                    throw new TimeoutException(string.Format("A Timeout occured while trying to make a connection to {0}:{1}.", settings.IP, settings.Port));
                }
            }

            try
            {
                lock (connectionLock)
                {
                    return ApexZDriverTranslator.SetDefaultSetting(location);
                }
            }
            catch (Exception)
            {
                try
                {
                    connection.Close(true, true, false);
                    connected = false;
                }
                catch
                {
                    //ignored
                }
                connection = null;
                throw;
            }
        }

        /// <summary>
        /// Connects first when no connection is held, and throws TimeoutException when that still
        /// leaves no connection.
        /// </summary>
        public IDictionary<ISetting, bool> SetProperties(IEnumerable<ISetting> settings, Type retryExcludedException = null)
        {
            if (connection == null)
            {
                Connect();
                if (connection == null)
                {
                    throw new TimeoutException(string.Format("A Timeout occured while trying to make a connection to {0}:{1}.", this.settings.IP, this.settings.Port));
                }
            }

            try
            {
                lock (connectionLock)
                {
                    return ApexZDriverTranslator.SetProperties(settings, retryExcludedException);
                }
            }
            catch (Exception)
            {
                // Error in the connection? reset the connection object
                try
                {
                    connection.Close(true, true, false);
                    connected = false;
                }
                catch
                {
                    //ignored
                }
                connection = null;
                throw;
            }
        }

        /// <summary>
        /// Wraps one name/value pair as a SocketSetting and lets exceptions from SetProperties
        /// propagate. Returns true only if at least one result came back and every result is true,
        /// so an empty result map yields false.
        /// </summary>
        public bool SetProperty(string propertyName, string value)
        {
            var results = SetProperties(new ISetting[] { new SocketSetting { Name = propertyName, Data = value } });
            return results.Count > 0 && results.Values.All(result => result);
        }

        /// <summary>
        /// Requires a connection like SetProperties; when an exchange fails, the connection is
        /// dropped before the exception is rethrown.
        /// </summary>
        public bool SendCommand(string command, object value)
        {
            if (connection == null)
            {
                Connect();
                if (connection == null)
                {
                    throw new TimeoutException(string.Format("A Timeout occured while trying to make a connection to {0}:{1}.", settings.IP, settings.Port));
                }
            }

            try
            {
                // Serialised against the other calls on connectionLock.
                lock (connectionLock)
                {
                    return ApexZDriverTranslator.SendCommand(command, value);
                }
            }
            catch (Exception)
            {
                try
                {
                    connection.Close(true, true, false);
                    connected = false;
                }
                catch
                {
                    //ignored
                }
                connection = null;
                throw;
            }
        }

        protected void OnNotifyNewSample(IDeviceRecord record)
        {
            // With no subscribers, the null-conditional call does nothing.
            OnNewSample?.Invoke(record);
        }

        protected void OnNotifyNewStatusChange(Dictionary<string, object> status)
        {
            OnStatusChanged?.Invoke(status);
        }

        /// <summary>
        /// Marks the connection down first and swallows any close error; the finally block clears
        /// connection even on the early return when none was held.
        /// </summary>
        public override void TerminateConnection()
        {
            try
            {
                connected = false;
                if (connection == null)
                    return;
                connection.Close(true, true, false);
            }
            catch (Exception)
            {
                //Ignored
            }
            finally
            {
                connection = null;
            }
        }
    }
}
