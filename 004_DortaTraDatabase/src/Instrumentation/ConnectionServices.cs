/*
 * Keeps the program's serial and Ethernet connection settings in memory, loads them from the
 * port_serial and port_ethernet tables, and writes changes back. It also tracks the live I/O
 * connection objects that run drivers. Init fills two config collections from the database.
 * Callers then edit them, and UpdateDatabase runs the pending DELETE, INSERT and UPDATE
 * statements, raising Removed, Added and ModifiedConnection. Handlers on the collections queue
 * removed configs for deletion and detach I/O connections when they leave their collections.
 * UpdateConnections (or the two Remove… methods in order) prunes I/O connections whose config is
 * gone or that have no drivers. Everything is static and shared process-wide.
 */
using System;
using System.Collections.Generic;
using System.Data;
using DortaTra.DataStructures.Instrumentation.Devices;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.DataStructures.Instrumentation.IO;
using DortaTra.Core;
using DortaTra.Database.Instrumentation.Drivers;
using DortaTra.Database.Instrumentation.IO;

namespace DortaTra.Database.Instrumentation
{
    /// <summary>
    /// Static-only service: every field, event and method is shared, so all callers see one set of
    /// collections and one ID counter.
    /// </summary>
    public class ConnectionServices
    {
        /// <summary>
        /// Backing delegate for AddedConnection; raised by UpdateDatabase after a new row is
        /// inserted, with a null sender.
        /// </summary>
        private static EventHandler<EventArgsConfigConn> AddedConnectionEvent;

        /// <summary>
        /// Shared ID counter used by get_NewConnectionID for both serial and Ethernet connections.
        /// It starts at 1 and only ever increases, so IDs are not reused from it within one run.
        /// </summary>
        private static int iNewID;

        /// <summary>
        /// Backing delegate for LoggingConnectionEvent; raised from IoConn_LoggingConnEvent with
        /// the formatted message.
        /// </summary>
        private static EventHandler<EventArgsRtLog> LoggingConnectionEventEvent;

        /// <summary>
        /// Backing delegate for ModifiedConnection; raised by UpdateDatabase after an UPDATE for a
        /// connection flagged WasModified.
        /// </summary>
        private static EventHandler<EventArgsConfigConn> ModifiedConnectionEvent;

        /// <summary>
        /// Backing delegate for RemovedConnection; raised by UpdateDatabase after each pending
        /// DELETE.
        /// </summary>
        private static EventHandler<EventArgsConfigConn> RemovedConnectionEvent;

        /// <summary>
        /// Live Ethernet, DCON Ethernet and Websocket configs. Init replaces this instance, so
        /// references taken from EthernetConnections before Init point at the old collection.
        /// </summary>
        private static ConfigConnEthernetCollection s_colCfgConnEthernet;

        /// <summary>
        /// Live serial configs (Modbus and DCON). Init replaces this instance as well.
        /// </summary>
        private static ConfigConnSerialCollection s_colCfgConnSerial;

        /// <summary>
        /// Ethernet configs removed from the live collection that already exist in the database.
        /// UpdateDatabase deletes their rows and then empties this list.
        /// </summary>
        private static readonly ConfigConnEthernetCollection s_colCfgRemConnEthernet;

        /// <summary>
        /// Serial counterpart of the pending-delete list above, filled by
        /// s_colCfgConnSerial_RemovedItem.
        /// </summary>
        private static readonly ConfigConnSerialCollection s_colCfgRemConnSerial;

        /// <summary>
        /// Running I/O connections keyed by connection type. Only the ModbusSerial and
        /// ModbusEthernet keys are created. DCON and Websocket types share these two entries
        /// through GetIoConnectionsByType.
        /// </summary>
        private static readonly IDictionary<ConnectionType, IoConnCollection> s_colIoConnCollections;

        /// <summary>
        /// Backing delegate for the parameterless UpdateDataCollectionStatus signal, raised after
        /// every driver status update.
        /// </summary>
        private static UpdateDataCollectionStatusEventHandler UpdateDataCollectionStatusEvent;

        /// <summary>
        /// Backing delegate for UpdatedDriverStatus, carrying a driver's instrument contact status.
        /// </summary>
        private static EventHandler<EventArgsInstrumentContactStatus> UpdatedDriverStatusEvent;

        /// <summary>
        /// Custom accessors combine and remove handlers on the static backing field. Because the
        /// field is static, a subscriber stays referenced until it unsubscribes explicitly.
        /// </summary>
        public static event EventHandler<EventArgsConfigConn> AddedConnection
        {
            add
            {
                ConnectionServices.AddedConnectionEvent = (EventHandler<EventArgsConfigConn>)Delegate.Combine(ConnectionServices.AddedConnectionEvent, value);
            }
            remove
            {
                ConnectionServices.AddedConnectionEvent = (EventHandler<EventArgsConfigConn>)Delegate.Remove(ConnectionServices.AddedConnectionEvent, value);
            }
        }

        public static event EventHandler<EventArgsRtLog> LoggingConnectionEvent
        {
            add
            {
                ConnectionServices.LoggingConnectionEventEvent = (EventHandler<EventArgsRtLog>)Delegate.Combine(ConnectionServices.LoggingConnectionEventEvent, value);
            }
            remove
            {
                ConnectionServices.LoggingConnectionEventEvent = (EventHandler<EventArgsRtLog>)Delegate.Remove(ConnectionServices.LoggingConnectionEventEvent, value);
            }
        }

        public static event EventHandler<EventArgsConfigConn> ModifiedConnection
        {
            add
            {
                ConnectionServices.ModifiedConnectionEvent = (EventHandler<EventArgsConfigConn>)Delegate.Combine(ConnectionServices.ModifiedConnectionEvent, value);
            }
            remove
            {
                ConnectionServices.ModifiedConnectionEvent = (EventHandler<EventArgsConfigConn>)Delegate.Remove(ConnectionServices.ModifiedConnectionEvent, value);
            }
        }

        public static event EventHandler<EventArgsConfigConn> RemovedConnection
        {
            add
            {
                ConnectionServices.RemovedConnectionEvent = (EventHandler<EventArgsConfigConn>)Delegate.Combine(ConnectionServices.RemovedConnectionEvent, value);
            }
            remove
            {
                ConnectionServices.RemovedConnectionEvent = (EventHandler<EventArgsConfigConn>)Delegate.Remove(ConnectionServices.RemovedConnectionEvent, value);
            }
        }

        public static event ConnectionServices.UpdateDataCollectionStatusEventHandler UpdateDataCollectionStatus
        {
            add
            {
                ConnectionServices.UpdateDataCollectionStatusEvent = (ConnectionServices.UpdateDataCollectionStatusEventHandler)Delegate.Combine(ConnectionServices.UpdateDataCollectionStatusEvent, value);
            }
            remove
            {
                ConnectionServices.UpdateDataCollectionStatusEvent = (ConnectionServices.UpdateDataCollectionStatusEventHandler)Delegate.Remove(ConnectionServices.UpdateDataCollectionStatusEvent, value);
            }
        }

        public static event EventHandler<EventArgsInstrumentContactStatus> UpdatedDriverStatus
        {
            add
            {
                ConnectionServices.UpdatedDriverStatusEvent = (EventHandler<EventArgsInstrumentContactStatus>)Delegate.Combine(ConnectionServices.UpdatedDriverStatusEvent, value);
            }
            remove
            {
                ConnectionServices.UpdatedDriverStatusEvent = (EventHandler<EventArgsInstrumentContactStatus>)Delegate.Remove(ConnectionServices.UpdatedDriverStatusEvent, value);
            }
        }

        /// <summary>
        /// Returns whatever instance s_colCfgConnEthernet holds now, which changes after Init.
        /// </summary>
        public static ConfigConnEthernetCollection EthernetConnections
        {
            get
            {
                return ConnectionServices.s_colCfgConnEthernet;
            }
        }

        /// <summary>
        /// Exposes the dictionary's Values view, so it reflects later changes to the dictionary.
        /// The null branch only applies if the dictionary field is unset.
        /// </summary>
        public static IEnumerable<IoConnCollection> IoConnCollections
        {
            get
            {
                if (ConnectionServices.s_colIoConnCollections != null)
                {
                    return ConnectionServices.s_colIoConnCollections.Values;
                }
                return null;
            }
        }

        public static ConfigConnSerialCollection SerialConnections
        {
            get
            {
                return ConnectionServices.s_colCfgConnSerial;
            }
        }

        /// <summary>
        /// The static constructor runs once, before the first use of the class, so the collections
        /// exist even if Init is never called.
        /// </summary>
        static ConnectionServices()
        {
            ConnectionServices.iNewID = 1;
            // Removal and clear handlers are wired so that any config dropped from a live
            // collection is queued for deletion in the database.
            ConnectionServices.s_colCfgConnSerial = new ConfigConnSerialCollection();
            ConnectionServices.s_colCfgConnSerial.ClearingItems += new EventHandler<EventArgs>(ConnectionServices.s_colCfgConnSerial_ClearingItems);
            ConnectionServices.s_colCfgConnSerial.RemovedItem += new EventHandler<EventArgsConfigConnSerial>(ConnectionServices.s_colCfgConnSerial_RemovedItem);
            ConnectionServices.s_colCfgConnEthernet = new ConfigConnEthernetCollection();
            ConnectionServices.s_colCfgConnEthernet.RemovedItem += new EventHandler<EventArgsConfigConnEthernet>(ConnectionServices.s_colCfgConnEthernet_RemovedItem);
            ConnectionServices.s_colCfgConnEthernet.ClearingItems += new EventHandler<EventArgs>(ConnectionServices.s_colCfgConnEthernet_ClearingItems);
            // The pending-delete lists are created only here; they are readonly, and Init only
            // clears them.
            ConnectionServices.s_colCfgRemConnSerial = new ConfigConnSerialCollection();
            ConnectionServices.s_colCfgRemConnEthernet = new ConfigConnEthernetCollection();
            IoConnCollection ioConnCollections = null;
            IoConnCollection ioConnCollections1 = null;
            // Two separate I/O collections, one for serial-type and one for Ethernet-type
            // connections, each wired to the same add, remove and clear handlers. A connection
            // added to either gets its events subscribed, and one removed from either is disposed.
            ioConnCollections = new IoConnCollection();
            ioConnCollections1 = new IoConnCollection();
            ioConnCollections.AddedItem += new EventHandler<EventArgsIoConn>(ConnectionServices.s_colIoConnX_AddedItem);
            ioConnCollections1.AddedItem += new EventHandler<EventArgsIoConn>(ConnectionServices.s_colIoConnX_AddedItem);
            ioConnCollections.RemovedItem += new EventHandler<EventArgsIoConn>(ConnectionServices.s_colIoConnX_RemovedItem);
            ioConnCollections1.RemovedItem += new EventHandler<EventArgsIoConn>(ConnectionServices.s_colIoConnX_RemovedItem);
            ioConnCollections.ClearingItems += new EventHandler<EventArgs>(ConnectionServices.s_colIoConnX_ClearingItems);
            ioConnCollections1.ClearingItems += new EventHandler<EventArgs>(ConnectionServices.s_colIoConnX_ClearingItems);
            ConnectionServices.s_colIoConnCollections = new Dictionary<ConnectionType, IoConnCollection>();
            ConnectionServices.s_colIoConnCollections.Add(ConnectionType.ModbusSerial, ioConnCollections);
            ConnectionServices.s_colIoConnCollections.Add(ConnectionType.ModbusEthernet, ioConnCollections1);
        }

        /// <summary>
        /// Returns -1 when the type maps to no config collection. Otherwise it advances the shared
        /// counter past every ID already in that collection. Example: the counter is 1 and the
        /// collection holds 1, 2 and 4. The loop moves to 2, then 3, and returns 3. The counter
        /// stays at 3, so a second call before a config with ID 3 is added returns 3 again. Only
        /// the live collection is checked, so an ID still held by a pending-delete entry can be
        /// handed out again.
        /// </summary>
        public static int get_NewConnectionID(ConnectionType iConnectionType)
        {
            ConfigConnCollection connectionsByType = null;
            connectionsByType = ConnectionServices.GetConnectionsByType(iConnectionType);
            if (connectionsByType == null)
            {
                return -1;
            }
            // Skipping -1 keeps a valid result from ever matching the "no collection" return
            // value.
            while (ConnectionServices.iNewID == -1 || connectionsByType.Contains(ConnectionServices.iNewID))
            {
                ConnectionServices.iNewID++;
            }
            return ConnectionServices.iNewID;
        }

        /// <summary>
        /// Picks the serial or Ethernet collection by type and looks the ID up through that
        /// collection's indexer. Types outside the five listed yield null. What a missing ID
        /// returns depends on the collection's indexer.
        /// </summary>
        public static ConfigConn GetConnection(ConnectionType iConnType, int iConnID)
        {
            ConfigConn configConn = null;
            switch (iConnType)
            {
                case ConnectionType.ModbusSerial:
                case ConnectionType.DconSerial:
                    {
                        configConn = ConnectionServices.SerialConnections[iConnID];
                        break;
                    }
                case ConnectionType.ModbusEthernet:
                case ConnectionType.DconEthernet:
                case ConnectionType.Websocket:
                    {
                        configConn = ConnectionServices.EthernetConnections[iConnID];
                        break;
                    }
                default:
                    {
                        configConn = null;
                        break;
                    }
            }
            return configConn;
        }

        /// <summary>
        /// Returns the same mapping as GetConnection: both serial types map to the serial
        /// collection, and the two Ethernet types plus Websocket map to the Ethernet collection.
        /// Any other type gives null, which get_NewConnectionID turns into -1.
        /// </summary>
        public static ConfigConnCollection GetConnectionsByType(ConnectionType iConnectionType)
        {
            if (iConnectionType == ConnectionType.ModbusSerial || iConnectionType == ConnectionType.DconSerial)
            {
                return ConnectionServices.SerialConnections;
            }
            if (iConnectionType == ConnectionType.ModbusEthernet || iConnectionType == ConnectionType.DconEthernet || iConnectionType == ConnectionType.Websocket)
            {
                return ConnectionServices.EthernetConnections;
            }
            return null;
        }

        /// <summary>
        /// DCON serial is folded into the ModbusSerial entry, and DCON Ethernet and Websocket into
        /// the ModbusEthernet entry. Any other type goes straight to the dictionary indexer, which
        /// throws KeyNotFoundException for a key that was never added.
        /// </summary>
        public static IoConnCollection GetIoConnectionsByType(ConnectionType iConnType)
        {
            if (iConnType == ConnectionType.DconSerial)
            {
                return ConnectionServices.s_colIoConnCollections[ConnectionType.ModbusSerial];
            }
            if (iConnType == ConnectionType.DconEthernet || iConnType == ConnectionType.Websocket)
            {
                return ConnectionServices.s_colIoConnCollections[ConnectionType.ModbusEthernet];
            }
            return ConnectionServices.s_colIoConnCollections[iConnType];
        }

        /// <summary>
        /// Reloads both config collections from the database into fresh instances, then swaps them
        /// in. Loaded items get IsNew and WasModified set to false, so a following UpdateDatabase
        /// writes nothing for them. Pending deletes are discarded because the database is now the
        /// source of truth. Call it before relying on SerialConnections or EthernetConnections
        /// having database contents.
        /// </summary>
        public static void Init()
        {
            IDataReader dataReader = null;
            ConfigConnSerialCollection configConnSerialCollection = null;
            ConfigConnEthernetCollection configConnEthernetCollection = null;
            ConfigConnSerial configConnSerialModbu = null;
            ConfigConnEthernet configConnEthernetModbu = null;
            string str = string.Empty;
            configConnSerialCollection = new ConfigConnSerialCollection();
            if (configConnSerialCollection != null)
            {
                str = "SELECT type, id, enable, com_port, baud_rate, data_bits, stop_bits, parity FROM port_serial";
                dataReader = DortaTra.Database.Database.DatabaseServices.DB.Main.SqlSelect(str);
                if (dataReader != null)
                {
                    // Column order follows the SELECT: 0 type, 1 id, 2 enable, 3 com_port, 4
                    // baud_rate, 5 data_bits, 6 stop_bits, 7 parity.
                    while (dataReader.Read())
                    {
                        // The type text is compared with the enum member name. Only an exact
                        // "DconSerial" yields a DCON config; any other value, including an unknown
                        // one, becomes a Modbus serial config.
                        str = dataReader.GetString(0);
                        if (str == ConnectionType.DconSerial.ToString())
                        {
                            configConnSerialModbu = new ConfigConnSerialDcon();
                        }
                        else
                        {
                            configConnSerialModbu = new ConfigConnSerialModbus();
                        }
                        configConnSerialModbu.ConnectionID = dataReader.GetInt32(1);
                        configConnSerialModbu.Enabled = dataReader.GetByte(2) != 0;
                        // A NULL com_port falls back to the connection ID. For example, row id 3
                        // with NULL com_port loads as ComPort 3. The column is read as a 16-bit
                        // integer.
                        configConnSerialModbu.ComPort = (dataReader.IsDBNull(3) ? configConnSerialModbu.ConnectionID : Convert.ToInt32(dataReader.GetInt16(3)));
                        // Baud rate and parity are stored as byte codes and wrapped in their value
                        // types. UpdateDatabase writes them back through ByteID.
                        configConnSerialModbu.BaudRate = new BaudRate(dataReader.GetByte(4));
                        configConnSerialModbu.DataBits = Convert.ToInt32(dataReader.GetByte(5));
                        configConnSerialModbu.StopBits = Convert.ToInt32(dataReader.GetByte(6));
                        configConnSerialModbu.Parity = new Parity(dataReader.GetByte(7));
                        // Clearing both flags marks the item as matching its row, so
                        // UpdateDatabase neither inserts nor updates it.
                        configConnSerialModbu.IsNew = false;
                        configConnSerialModbu.WasModified = false;
                        configConnSerialCollection.Add(configConnSerialModbu);
                    }
                    // The serial read loop has no per-row try/catch, so an exception while reading
                    // a row leaves Init before this Close.
                    dataReader.Close();
                    dataReader.Dispose();
                }
                // The new collection is swapped in only after every row is added. Its handlers are
                // attached afterwards because a new instance starts with no subscriptions; without
                // them, later removals would not be queued for deletion.
                ConnectionServices.s_colCfgConnSerial = configConnSerialCollection;
                ConnectionServices.s_colCfgRemConnSerial.Clear();
                ConnectionServices.s_colCfgConnSerial.ClearingItems += new EventHandler<EventArgs>(ConnectionServices.s_colCfgConnSerial_ClearingItems);
                ConnectionServices.s_colCfgConnSerial.RemovedItem += new EventHandler<EventArgsConfigConnSerial>(ConnectionServices.s_colCfgConnSerial_RemovedItem);
            }
            configConnEthernetCollection = new ConfigConnEthernetCollection();
            if (configConnEthernetCollection != null)
            {
                str = "SELECT type, id, enable, ip_address, port FROM port_ethernet";
                dataReader = DortaTra.Database.Database.DatabaseServices.DB.Main.SqlSelect(str);
                if (dataReader != null)
                {
                    while (dataReader.Read())
                    {
                        // Each Ethernet row is wrapped on its own. A row that fails, for example
                        // when IPAddress.Parse rejects the stored text, is logged and skipped, and
                        // the remaining rows still load.
                        try
                        {
                            str = dataReader.GetString(0);
                            // Exact matches on "DconEthernet" and "Websocket" select those config
                            // kinds; every other type text becomes a Modbus Ethernet config.
                            if (str == ConnectionType.DconEthernet.ToString())
                            {
                                configConnEthernetModbu = new ConfigConnEthernetDcon();
                            }
                            else if (str == ConnectionType.Websocket.ToString())
                            {
                                configConnEthernetModbu = new ConfigConnWebsocket();
                            }
                            else
                            {
                                configConnEthernetModbu = new ConfigConnEthernetModbus();
                            }
                            configConnEthernetModbu.ConnectionID = dataReader.GetInt32(1);
                            configConnEthernetModbu.Enabled = dataReader.GetByte(2) != 0;
                            configConnEthernetModbu.IPAddress = System.Net.IPAddress.Parse(dataReader.GetString(3));
                            configConnEthernetModbu.Port = dataReader.GetInt32(4);
                            configConnEthernetModbu.IsNew = false;
                            configConnEthernetModbu.WasModified = false;
                            configConnEthernetCollection.Add(configConnEthernetModbu);
                        }
                        catch (Exception exception)
                        {
                            Logging.DiagnosticServices.Log(exception);
                        }
                    }
                    dataReader.Close();
                    dataReader.Dispose();
                }
                // Swap-in, pending-delete reset and handler wiring mirror the serial branch above.
                ConnectionServices.s_colCfgConnEthernet = configConnEthernetCollection;
                ConnectionServices.s_colCfgRemConnEthernet.Clear();
                ConnectionServices.s_colCfgConnEthernet.RemovedItem += new EventHandler<EventArgsConfigConnEthernet>(ConnectionServices.s_colCfgConnEthernet_RemovedItem);
                ConnectionServices.s_colCfgConnEthernet.ClearingItems += new EventHandler<EventArgs>(ConnectionServices.s_colCfgConnEthernet_ClearingItems);
            }
        }

        /// <summary>
        /// Event handler for an instrument change. It walks every driver of every I/O connection
        /// and re-announces the status of each driver whose contact status refers to the changed
        /// instrument. That raises UpdatedDriverStatus and UpdateDataCollectionStatus once per
        /// matching driver. A null argument or a null instrument makes it do nothing.
        /// </summary>
        public static void InstrumentServices_ModifiedInstrument(object sender, EventArgsInstrument e)
        {
            IoConnCollection ioConnCollection = null;
            IoConn nullable = null;
            DriverRt item = null;
            if (e == null)
            {
                return;
            }
            if (e.Instrument == null)
            {
                return;
            }
            if (ConnectionServices.s_colIoConnCollections != null)
            {
                foreach (IoConnCollection value in ConnectionServices.s_colIoConnCollections.Values)
                {
                    ioConnCollection = value;
                    if (ioConnCollection == null)
                    {
                        continue;
                    }
                    foreach (object obj in ioConnCollection)
                    {
                        // Direct casts: an element that is not an IoConn, or a driver that is not
                        // a DriverRt, throws InvalidCastException here.
                        nullable = (IoConn)obj;
                        if (nullable == null || nullable.Drivers == null)
                        {
                            continue;
                        }
                        foreach (object driver in nullable.Drivers)
                        {
                            item = (DriverRt)driver;
                            if (item != null && item.InstrumentContactStatus != null && item.InstrumentContactStatus.InstrumentID == e.Instrument.InstrumentID)
                            {
                                // Reuses the private status handler so listeners get the same two
                                // events as for a status change coming from the connection itself.
                                ConnectionServices.IoConn_UpdatedDriverStatus(null, new EventArgsDriver(item));
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// First half of the pruning in UpdateConnections. Any I/O connection whose config no
        /// longer resolves through GetConnection has its drivers cleared. The connection object
        /// itself stays in its collection until RemoveConnectionsWithoutDrivers runs. Always
        /// returns true.
        /// </summary>
        public static bool RemoveConnectionsWithoutConfig()
        {
            foreach (IoConnCollection value in ConnectionServices.s_colIoConnCollections.Values)
            {
                if (value == null)
                {
                    continue;
                }
                foreach (IoConn ioConn in value)
                {
                    // The config's ConnectionID is passed through Convert.ToInt32 before the
                    // lookup.
                    if (ioConn == null || ioConn.Config == null || ConnectionServices.GetConnection(ioConn.Config.ConnectionType, Convert.ToInt32(ioConn.Config.ConnectionID)) != null)
                    {
                        continue;
                    }
                    ioConn.Drivers.Clear();
                }
            }
            return true;
        }

        /// <summary>
        /// Second half of the pruning: removes every I/O connection that has a non-null, empty
        /// driver list. Connections with a null Drivers are left in place. Always returns true.
        /// </summary>
        public static bool RemoveConnectionsWithoutDrivers()
        {
            bool flag = false;
            foreach (IoConnCollection value in ConnectionServices.s_colIoConnCollections.Values)
            {
                if (value == null)
                {
                    continue;
                }
                // Removing an item while enumerating would invalidate the enumerator. So each pass
                // removes at most one connection, breaks out, and starts over until a full pass
                // removes nothing. Three driverless connections take four passes.
                do
                {
                    flag = false;
                    foreach (IoConn ioConn in value)
                    {
                        if (ioConn == null || ioConn.Config == null || ioConn.Drivers == null || ioConn.Drivers.Count > 0)
                        {
                            continue;
                        }
                        // Removal goes by the config's connection ID, which is the key the I/O
                        // collection is expected to use.
                        value.Remove(ioConn.Config.ConnectionID);
                        flag = true;
                        break;
                    }
                }
                while (flag);
            }
            return true;
        }

        /// <summary>
        /// Runs the same two steps as RemoveConnectionsWithoutConfig and then
        /// RemoveConnectionsWithoutDrivers, in one call. The order matters: clearing the drivers of
        /// orphaned connections first makes them driverless, so the second loop removes them in the
        /// same call.
        /// </summary>
        public static void UpdateConnections()
        {
            bool flag = false;

            foreach (var colIoConn in ConnectionServices.s_colIoConnCollections.Values)
            {
                if (colIoConn == null)
                    continue;
                foreach (IoConn ioConn in colIoConn)
                {
                    if (ioConn == null || ioConn.Config == null || ConnectionServices.GetConnection(ioConn.Config.ConnectionType, Convert.ToInt32(ioConn.Config.ConnectionID)) != null)
                        continue;
                    ioConn.Drivers.Clear();
                }
            }
            foreach (var colIoConn in ConnectionServices.s_colIoConnCollections.Values)
            {
                if (colIoConn == null)
                    continue;
                do
                {
                    flag = false;
                    foreach (IoConn ioConn in colIoConn)
                    {
                        if (ioConn == null || ioConn.Config == null || ioConn.Drivers == null || ioConn.Drivers.Count > 0)
                            continue;
                        colIoConn.Remove(ioConn.Config.ConnectionID);
                        flag = true;
                        break;
                    }
                }
                while (flag);
            }

        }

        /// <summary>
        /// Writes pending changes in a fixed order: deletes of removed serial and Ethernet configs,
        /// then inserts or updates of live serial configs, then of live Ethernet configs. Deletes
        /// come first, so a new connection that reuses a removed one's ID is inserted after the old
        /// row is gone. Statements are built by concatenation, and the SqlExecute results are not
        /// checked. The method always returns true.
        /// </summary>
        public static bool UpdateDatabase()
        {
            ConfigConnSerial item = null;
            ConfigConnEthernet configConnEthernet = null;
            string str = string.Empty;
            if (ConnectionServices.s_colCfgRemConnSerial != null)
            {
                foreach (object stCfgRemConnSerial in ConnectionServices.s_colCfgRemConnSerial)
                {
                    item = (ConfigConnSerial)stCfgRemConnSerial;
                    if (item == null)
                    {
                        continue;
                    }
                    // Deletes match on id alone, inside the table for that connection family.
                    string str1 = "DELETE FROM port_serial WHERE id = ";
                    int connectionID = item.ConnectionID;
                    str = str1 + connectionID.ToString();
                    DortaTra.Database.Database.DatabaseServices.DB.Main.SqlExecute(str);
                    if (ConnectionServices.RemovedConnectionEvent == null)
                    {
                        continue;
                    }
                    // Listeners are told after the DELETE has run; the sender is null.
                    ConnectionServices.RemovedConnectionEvent(null, new EventArgsConfigConn(item));
                }
                // Emptying the list afterwards keeps a second call from deleting the same rows
                // again or raising the event again.
                ConnectionServices.s_colCfgRemConnSerial.Clear();
            }
            if (ConnectionServices.s_colCfgRemConnEthernet != null)
            {
                foreach (object stCfgRemConnEthernet in ConnectionServices.s_colCfgRemConnEthernet)
                {
                    configConnEthernet = (ConfigConnEthernet)stCfgRemConnEthernet;
                    if (configConnEthernet == null)
                    {
                        continue;
                    }
                    string str2 = "DELETE FROM port_ethernet WHERE id = ";
                    int connectionID1 = configConnEthernet.ConnectionID;
                    str = str2 + connectionID1.ToString();
                    DortaTra.Database.Database.DatabaseServices.DB.Main.SqlExecute(str);
                    if (ConnectionServices.RemovedConnectionEvent == null)
                    {
                        continue;
                    }
                    ConnectionServices.RemovedConnectionEvent(null, new EventArgsConfigConn(configConnEthernet));
                }
                ConnectionServices.s_colCfgRemConnEthernet.Clear();
            }
            foreach (object serialConnection in ConnectionServices.SerialConnections)
            {
                item = (ConfigConnSerial)serialConnection;
                if (item == null)
                {
                    continue;
                }
                // IsNew takes precedence over WasModified: a new item is inserted with its current
                // values, then both flags are cleared so the next call does nothing for it.
                if (item.IsNew)
                {
                    // The array holds the statement pieces in column order. Values go between ", "
                    // separators, booleans and text go through the database's SQL converters, and
                    // the closing ")" ends it.
                    string[] strArrays = new string[] { "INSERT INTO port_serial (id, enable, com_port, type, baud_rate, data_bits, stop_bits, parity) VALUES (", null, null, null, null, null, null, null, null, null, null, null, null, null, null, null, null };
                    int connectionID2 = item.ConnectionID;
                    strArrays[1] = connectionID2.ToString();
                    strArrays[2] = ", ";
                    strArrays[3] = DortaTra.Database.Database.DatabaseServices.DB.Main.Convert.BoolToSql(item.Enabled);
                    strArrays[4] = ", ";
                    int comPort = item.ComPort;
                    strArrays[5] = comPort.ToString();
                    strArrays[6] = ", ";
                    strArrays[7] = DortaTra.Database.Database.DatabaseServices.DB.Main.Convert.StringToSql(item.ConnectionType.ToString());
                    strArrays[8] = ", ";
                    strArrays[9] = item.BaudRate.ByteID.ToString();
                    strArrays[10] = ", ";
                    comPort = item.DataBits;
                    strArrays[11] = comPort.ToString();
                    strArrays[12] = ", ";
                    comPort = item.StopBits;
                    strArrays[13] = comPort.ToString();
                    strArrays[14] = ", ";
                    strArrays[15] = item.Parity.ByteID.ToString();
                    strArrays[16] = ")";
                    str = string.Concat(strArrays);
                    DortaTra.Database.Database.DatabaseServices.DB.Main.SqlExecute(str);
                    item.IsNew = false;
                    item.WasModified = false;
                    if (ConnectionServices.AddedConnectionEvent == null)
                    {
                        continue;
                    }
                    ConnectionServices.AddedConnectionEvent(null, new EventArgsConfigConn(item));
                }
                else
                {
                    // Existing items are written only when flagged as modified; unchanged ones are
                    // skipped without any SQL.
                    if (!item.WasModified)
                    {
                        continue;
                    }
                    // The UPDATE writes enable, com_port, baud_rate, data_bits, stop_bits and
                    // parity but not type, so the connection type is stored only at insert.
                    string[] strArrays1 = new string[] { "UPDATE port_serial SET enable = ", null, null, null, null, null, null, null, null, null, null, null, null, null };
                    strArrays1[1] = DortaTra.Database.Database.DatabaseServices.DB.Main.Convert.BoolToSql(item.Enabled);
                    strArrays1[2] = ", com_port = ";
                    int num = item.ComPort;
                    strArrays1[3] = num.ToString();
                    strArrays1[4] = ", baud_rate = ";
                    strArrays1[5] = item.BaudRate.ByteID.ToString();
                    strArrays1[6] = ", data_bits = ";
                    num = item.DataBits;
                    strArrays1[7] = num.ToString();
                    strArrays1[8] = ", stop_bits = ";
                    num = item.StopBits;
                    strArrays1[9] = num.ToString();
                    strArrays1[10] = ", parity = ";
                    strArrays1[11] = item.Parity.ByteID.ToString();
                    strArrays1[12] = " WHERE id = ";
                    num = item.ConnectionID;
                    strArrays1[13] = num.ToString();
                    str = string.Concat(strArrays1);
                    DortaTra.Database.Database.DatabaseServices.DB.Main.SqlExecute(str);
                    item.WasModified = false;
                    if (ConnectionServices.ModifiedConnectionEvent == null)
                    {
                        continue;
                    }
                    ConnectionServices.ModifiedConnectionEvent(null, new EventArgsConfigConn(item));
                }
            }
            foreach (object ethernetConnection in ConnectionServices.EthernetConnections)
            {
                configConnEthernet = (ConfigConnEthernet)ethernetConnection;
                if (configConnEthernet == null)
                {
                    continue;
                }
                // Same insert, update and flag handling as for serial connections, using the
                // Ethernet columns. The IP address is stored as its text form.
                if (configConnEthernet.IsNew)
                {
                    string[] strArrays3 = new string[] { "INSERT INTO port_ethernet (id, enable, type, ip_address, port) VALUES (", null, null, null, null, null, null, null, null, null, null };
                    int num1 = configConnEthernet.ConnectionID;
                    strArrays3[1] = num1.ToString();
                    strArrays3[2] = ", ";
                    strArrays3[3] = DortaTra.Database.Database.DatabaseServices.DB.Main.Convert.BoolToSql(configConnEthernet.Enabled);
                    strArrays3[4] = ", ";
                    strArrays3[5] = DortaTra.Database.Database.DatabaseServices.DB.Main.Convert.StringToSql(configConnEthernet.ConnectionType.ToString());
                    strArrays3[6] = ", ";
                    strArrays3[7] = DortaTra.Database.Database.DatabaseServices.DB.Main.Convert.StringToSql(configConnEthernet.IPAddress.ToString());
                    strArrays3[8] = ", ";
                    num1 = configConnEthernet.Port;
                    strArrays3[9] = num1.ToString();
                    strArrays3[10] = ")";
                    str = string.Concat(strArrays3);
                    DortaTra.Database.Database.DatabaseServices.DB.Main.SqlExecute(str);
                    configConnEthernet.IsNew = false;
                    configConnEthernet.WasModified = false;
                    if (ConnectionServices.AddedConnectionEvent == null)
                    {
                        continue;
                    }
                    ConnectionServices.AddedConnectionEvent(null, new EventArgsConfigConn(configConnEthernet));
                }
                else
                {
                    if (!configConnEthernet.WasModified)
                    {
                        continue;
                    }
                    // As with serial, the UPDATE leaves the type column untouched.
                    string[] strArrays2 = new string[] { "UPDATE port_ethernet SET enable = ", null, null, null, null, null, null, null };
                    strArrays2[1] = DortaTra.Database.Database.DatabaseServices.DB.Main.Convert.BoolToSql(configConnEthernet.Enabled);
                    strArrays2[2] = ", ip_address = ";
                    strArrays2[3] = DortaTra.Database.Database.DatabaseServices.DB.Main.Convert.StringToSql(configConnEthernet.IPAddress.ToString());
                    strArrays2[4] = ", port = ";
                    int port = configConnEthernet.Port;
                    strArrays2[5] = port.ToString();
                    strArrays2[6] = " WHERE id = ";
                    port = configConnEthernet.ConnectionID;
                    strArrays2[7] = port.ToString();
                    str = string.Concat(strArrays2);
                    DortaTra.Database.Database.DatabaseServices.DB.Main.SqlExecute(str);
                    configConnEthernet.WasModified = false;
                    if (ConnectionServices.ModifiedConnectionEvent == null)
                    {
                        continue;
                    }
                    ConnectionServices.ModifiedConnectionEvent(null, new EventArgsConfigConn(configConnEthernet));
                }
            }
            return true;
        }

        /// <summary>
        /// Subscribed on every I/O connection added to either I/O collection. It drops events that
        /// lack a sender, arguments, connection, config or message text. Otherwise it formats the
        /// message with the connection's config Name.
        /// </summary>
        private static void IoConn_LoggingConnEvent(object sender, EventArgsIoConnLog e)
        {
            string log = string.Empty;
            if (sender == null || e == null)
            {
                return;
            }
            if (e.Connection == null || e.Message == null)
            {
                return;
            }
            if (e.Connection.Config == null)
            {
                return;
            }
            if (e.Message.Length <= 0)
            {
                return;
            }
            log = Strings.LogRTConnectionMessageFormat;
            log = string.Format(log, e.Connection.Config.Name, e.Message);
            // CanSave chooses between a persisted log entry, written as the system user with the
            // Driver entry type, and diagnostic logging only. In both cases LoggingConnectionEvent
            // is then raised with the same text and the IsError flag.
            if (e.CanSave)
            {
                DortaTra.Database.Database.LogServices.Write(Logging.NonUserNames.System, Logging.LogEntryType.Driver, log, false);
            }
            else
            {
                Logging.DiagnosticServices.Log(log);
            }
            ConnectionServices.LoggingConnectionEventEvent?.Invoke(null, new EventArgsRtLog(e.IsError, log));
        }

        /// <summary>
        /// Reached from a connection's UpdatedDriverStatus event and from
        /// InstrumentServices_ModifiedInstrument. Drivers without an InstrumentContactStatus are
        /// ignored.
        /// </summary>
        private static void IoConn_UpdatedDriverStatus(object sender, EventArgsDriver e)
        {
            DriverRt driver = null;
            EventArgsInstrumentContactStatus eventArgsInstrumentContactStatu = null;
            if (e == null)
            {
                return;
            }
            if (e.Driver == null)
            {
                return;
            }
            // A driver that is not a DriverRt throws InvalidCastException at this cast.
            driver = (DriverRt)e.Driver;
            if (driver == null)
            {
                return;
            }
            if (driver.InstrumentContactStatus == null)
            {
                return;
            }
            eventArgsInstrumentContactStatu = new EventArgsInstrumentContactStatus(driver.InstrumentContactStatus);
            // The contact-status event is raised before the parameterless data-collection signal,
            // so listeners of the second see the status already announced.
            ConnectionServices.UpdatedDriverStatusEvent?.Invoke(null, eventArgsInstrumentContactStatu);
            ConnectionServices.UpdateDataCollectionStatusEvent?.Invoke();
        }

        /// <summary>
        /// Raised by the collection while it still holds its items, since the handler enumerates
        /// them. Each item is routed through the removal handler, so a Clear queues the same
        /// deletes as removing each item one by one.
        /// </summary>
        private static void s_colCfgConnEthernet_ClearingItems(object sender, EventArgs e)
        {
            ConfigConnEthernet item = null;
            if (sender == null)
            {
                return;
            }
            if (!(sender is ConfigConnEthernetCollection))
            {
                return;
            }
            foreach (object nullable in (ConfigConnEthernetCollection)sender)
            {
                item = (ConfigConnEthernet)nullable;
                ConnectionServices.s_colCfgConnEthernet_RemovedItem(sender, new EventArgsConfigConnEthernet(item));
            }
        }

        /// <summary>
        /// Drops instrument contacts tied to the removed connection. The config is queued for a
        /// database DELETE only if it is already stored (not IsNew); a config never inserted simply
        /// disappears.
        /// </summary>
        private static void s_colCfgConnEthernet_RemovedItem(object sender, EventArgsConfigConnEthernet e)
        {
            if (e == null)
            {
                return;
            }
            if (e.Config == null)
            {
                return;
            }
            InstrumentContactServices.InstrumentContacts.RemoveByConnection(e.Config.ConnectionType, e.Config.ConnectionID);
            if (!e.Config.IsNew && ConnectionServices.s_colCfgRemConnEthernet != null)
            {
                ConnectionServices.s_colCfgRemConnEthernet.Add(e.Config);
            }
        }

        /// <summary>
        /// Serial counterpart of the Ethernet clearing handler: each remaining item goes through
        /// the removal handler.
        /// </summary>
        private static void s_colCfgConnSerial_ClearingItems(object sender, EventArgs e)
        {
            ConfigConnSerial item = null;
            if (sender == null)
            {
                return;
            }
            if (!(sender is ConfigConnSerialCollection))
            {
                return;
            }
            foreach (object nullable in (ConfigConnSerialCollection)sender)
            {
                item = (ConfigConnSerial)nullable;
                ConnectionServices.s_colCfgConnSerial_RemovedItem(sender, new EventArgsConfigConnSerial(item));
            }
        }

        /// <summary>
        /// Same rule as the Ethernet handler: contacts on this connection are removed, and only
        /// configs already stored are queued for deletion.
        /// </summary>
        private static void s_colCfgConnSerial_RemovedItem(object sender, EventArgsConfigConnSerial e)
        {
            if (e == null)
            {
                return;
            }
            if (e.Config == null)
            {
                return;
            }
            InstrumentContactServices.InstrumentContacts.RemoveByConnection(e.Config.ConnectionType, e.Config.ConnectionID);
            if (!e.Config.IsNew && ConnectionServices.s_colCfgRemConnSerial != null)
            {
                ConnectionServices.s_colCfgRemConnSerial.Add(e.Config);
            }
        }

        /// <summary>
        /// Subscribes the new I/O connection's logging, driver-logging and status events. These
        /// subscriptions are undone in s_colIoConnX_RemovedItem.
        /// </summary>
        private static void s_colIoConnX_AddedItem(object sender, EventArgsIoConn e)
        {
            if (e == null)
            {
                return;
            }
            if (e.Connection == null)
            {
                return;
            }
            e.Connection.LoggingConnEvent += new EventHandler<EventArgsIoConnLog>(ConnectionServices.IoConn_LoggingConnEvent);
            e.Connection.LoggingDriverEvent += new EventHandler<EventArgsDriverLog>(DriverServices.IoConn_LoggingDriverEvent);
            e.Connection.UpdatedDriverStatus += new EventHandler<EventArgsDriver>(ConnectionServices.IoConn_UpdatedDriverStatus);
        }

        /// <summary>
        /// Runs the removal handler for every connection still in the collection, so each one is
        /// disposed and unsubscribed on a Clear.
        /// </summary>
        private static void s_colIoConnX_ClearingItems(object sender, EventArgs e)
        {
            IoConn item = null;
            if (sender == null)
            {
                return;
            }
            if (!(sender is IoConnCollection))
            {
                return;
            }
            foreach (object nullable in (IoConnCollection)sender)
            {
                item = (IoConn)nullable;
                ConnectionServices.s_colIoConnX_RemovedItem(sender, new EventArgsIoConn(item));
            }
        }

        /// <summary>
        /// Disposes the connection, then detaches the three handlers added on insertion. The fresh
        /// delegate instances still match the subscribed ones, because delegates to the same static
        /// method compare equal.
        /// </summary>
        private static void s_colIoConnX_RemovedItem(object sender, EventArgsIoConn e)
        {
            if (e == null)
            {
                return;
            }
            if (e.Connection == null)
            {
                return;
            }
            e.Connection.Dispose();
            e.Connection.LoggingConnEvent -= new EventHandler<EventArgsIoConnLog>(ConnectionServices.IoConn_LoggingConnEvent);
            e.Connection.LoggingDriverEvent -= new EventHandler<EventArgsDriverLog>(DriverServices.IoConn_LoggingDriverEvent);
            e.Connection.UpdatedDriverStatus -= new EventHandler<EventArgsDriver>(ConnectionServices.IoConn_UpdatedDriverStatus);
        }

        /// <summary>
        /// Carries no data; subscribers only learn that some driver status changed and must read
        /// whatever state they need themselves.
        /// </summary>
        public delegate void UpdateDataCollectionStatusEventHandler();
    }
}
