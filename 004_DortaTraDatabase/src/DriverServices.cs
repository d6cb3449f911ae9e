/*
 * Keeps the process-wide list of configured instrument drivers and their parameters, loads it from
 * the driver and driver_param tables, and writes edits back. Removal and clearing events on the
 * live collection copy already-saved drivers into a second collection. UpdateDatabase turns that
 * collection into DELETE statements, then inserts or updates drivers and parameters according to
 * their IsNew and WasModified flags. Other methods compare configs with the running drivers on
 * each connection and stop or remove the ones that are disabled or whose type changed. A relay
 * formats driver log messages, records them and passes them on to subscribers.
 */
using DortaTra.Database.Instrumentation.Drivers;
using DortaTra.DataStructures.Instrumentation.Drivers;
using Logging;
using System;
using System.Data;

namespace DortaTra.Database
{
    public class DriverServices
    {
        /// <summary>
        /// Runs once before first use, so Drivers and the removed-drivers list exist even before
        /// Init has loaded anything.
        /// </summary>
        static DriverServices()
        {
            // Used in NewDriverID method
            NewDriverID_iNewID = 1;

            s_colCfgDrivers = new DortaTra.Database.Instrumentation.Drivers.ConfigDriverCollection();
            // These handlers let UpdateDatabase delete rows later: each saved driver removed from
            // the list is queued in s_colCfgRemDrivers.
            s_colCfgDrivers.RemovedItem += s_colCfgDrivers_RemovedItem;
            s_colCfgDrivers.ClearingItems += s_colCfgDrivers_ClearingItems;

            s_colCfgRemDrivers = new ConfigDriverCollection();

        }

        /// <summary>
        /// Private, so the class is used only through its static members.
        /// </summary>
        private DriverServices()
        {
        }
        /// <summary>
        /// Rebuilds the driver list from the database in two passes: driver rows first, then
        /// parameter rows, each attached to its driver by id. The parameter pass needs the new list
        /// to be in place already. A null reader, as from a closed database, skips that pass and
        /// leaves it empty.
        /// </summary>
        public static void Init()
        {
            // Queries
            IDataReader reader = null;
            ConfigDriverCollection colCfgDrivers = null;
            ConfigDriver cfgDriver = null;
            ConfigDriverParam cfgDriverParam = null;
            string sSql = string.Empty;

            // Set up drivers and params
            colCfgDrivers = new DortaTra.Database.Instrumentation.Drivers.ConfigDriverCollection();
            if (colCfgDrivers != null)
            {
                sSql = "SELECT id, type, is_shared FROM driver";
                reader = DortaTra.Database.Database.DatabaseServices.DB.Main.SqlSelect(sSql);
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        cfgDriver = new DataStructures.Instrumentation.Drivers.ConfigDriver();
                        if (cfgDriver != null)
                        {
                            cfgDriver.DriverID = reader.GetInt32(0);
                            cfgDriver.DriverType = new DortaTra.DataStructures.Instrumentation.Drivers.DriverType(reader.GetInt16(1));
                            // is_shared is stored as a byte; any non-zero value means shared.
                            cfgDriver.Shared = reader.GetByte(2) != 0 ? true : false;
                            // Loaded drivers are marked neither new nor modified, so
                            // UpdateDatabase writes nothing for them until they are edited.
                            cfgDriver.IsNew = false;
                            cfgDriver.WasModified = false;
                            colCfgDrivers.Add(cfgDriver);
                        }
                    }
                    reader.Close();
                    reader.Dispose();
                }

                // Replace current collection with database content
                s_colCfgDrivers = colCfgDrivers;
                // The collection is swapped instead of cleared, so the old drivers raise no
                // removal events and none is queued for deletion. Pending removals are dropped
                // because the list now mirrors the database.
                s_colCfgRemDrivers.Clear();
                // Attached to the new instance so that later removals from it are still queued.
                s_colCfgDrivers.RemovedItem += s_colCfgDrivers_RemovedItem;
                s_colCfgDrivers.ClearingItems += s_colCfgDrivers_ClearingItems;
            }

            // Set each drivers params
            sSql = "SELECT id, driver_id, name, val FROM driver_param";
            reader = Database.DatabaseServices.DB.Main.SqlSelect(sSql);
            if (reader != null)
            {
                while (reader.Read())
                {
                    // Each row carries the param id, the owning driver id, the name and the value;
                    // the value has surrounding whitespace trimmed.
                    cfgDriverParam = new DortaTra.DataStructures.Instrumentation.Drivers.ConfigDriverParam(
                        reader.GetInt32(0),
                        reader.GetInt32(1),
                        reader.GetString(2),
                        reader.GetString(3).Trim());
                    if (cfgDriverParam != null)
                    {
                        // A parameter is attached only when the indexer yields a driver for its
                        // driver_id; otherwise the row is skipped.
                        cfgDriver = s_colCfgDrivers[cfgDriverParam.DriverID];
                        if (cfgDriver != null)
                        {
                            if (cfgDriver.Parameters != null)
                            {
                                // Cleared before adding, so loaded parameters are not written back
                                // by UpdateDatabase.
                                cfgDriverParam.IsNew = false;
                                cfgDriverParam.WasModified = false;
                                cfgDriver.Parameters.Add(cfgDriverParam);
                            }
                        }
                    }
                }
                reader.Close();
                reader.Dispose();
            }
        }

        public static bool RemoveChangedDrivers()
        {
            DortaTra.Database.Instrumentation.Drivers.DriverRt driver = null;
            DortaTra.Database.Instrumentation.IO.IoConnCollection ioConnCollection = null;
            DortaTra.DataStructures.Instrumentation.IO.IoConn ioConn = null;


            // Checks each configured driver against every connection of every connection type and
            // removes a running driver whose type no longer matches the config, so the connection
            // keeps no driver of the old type under that id.
            foreach (ConfigDriver cfgDriver in s_colCfgDrivers)
            {
                if (cfgDriver != null)
                {
                    foreach (DortaTra.Database.Instrumentation.IO.IoConnCollection ioConns in DortaTra.Database.Instrumentation.ConnectionServices.IoConnCollections)
                    {
                        ioConnCollection = ioConns;
                        if (ioConnCollection != null)
                        {
                            //Iterate through all the ioConns
                            foreach (object o in ioConnCollection)
                            {
                                ioConn = (DataStructures.Instrumentation.IO.IoConn)o;
                                //Get the driver with the same driver ID
                                if ((ioConn != null) && (ioConn.Drivers != null))
                                {
                                    // The DriverID is converted to int for the lookup, and the
                                    // result is cast to DriverRt, so each running driver must be
                                    // of that type.
                                    driver = (DriverRt)ioConn.Drivers.GetByDriverID(System.Convert.ToInt32(cfgDriver.DriverID));
                                    //We found a driver, check if it is different.
                                    if (driver != null)
                                    {
                                        // Either branch ends the scan of this connection
                                        // collection at the first connection holding the id; the
                                        // other connection collections are still scanned.
                                        if (driver.DriverType.ID == cfgDriver.DriverType.ID)
                                        {
                                            //They are the same, don't do anything
                                            break;
                                        }
                                        else
                                        {
                                            //Otherwise remove it
                                            ioConn.Drivers.Remove(System.Convert.ToInt32(cfgDriver.DriverID));
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return (true);
        }

        public static bool StopDisabledDrivers()
        {
            DriverRt driver = null;
            DortaTra.DataStructures.Instrumentation.IO.ConfigConn config = null;
            DortaTra.Database.Instrumentation.IO.IoConnCollection ioConnCollection = null;
            DortaTra.DataStructures.Instrumentation.IO.IoConn ioConn = null;
            // Walks every instrument contact, finds its connection config and the live connection
            // with the same id, and stops the contact's running driver when either the connection
            // or the contact is disabled. Contacts whose config or live connection cannot be found
            // are skipped. Drivers are stopped here, not removed.
            foreach (DortaTra.DataStructures.Instrumentation.Drivers.ConfigInstrumentContact instrumentContact in DortaTra.Database.Instrumentation.InstrumentContactServices.InstrumentContacts)
            {
                if (instrumentContact != null)
                {
                    //Find the config for the connection
                    config = DortaTra.Database.Instrumentation.ConnectionServices.GetConnection(instrumentContact.ConnectionType, System.Convert.ToInt32(instrumentContact.ConnectionID));
                    // Both lookups use the contact's connection type and id, so the config and the
                    // live connection describe the same connection.
                    ioConnCollection = DortaTra.Database.Instrumentation.ConnectionServices.GetIoConnectionsByType(instrumentContact.ConnectionType);

                    if (ioConnCollection != null)
                    {
                        ioConn = ioConnCollection[System.Convert.ToInt32(instrumentContact.ConnectionID)];
                    }
                    else
                    {
                        ioConn = null;
                    }

                    if ((config != null) && (ioConn != null))
                    {
                        //See if the connection is disabled
                        if ((config.Enabled == false) || (instrumentContact.Enabled == false))
                        {
                            driver = (DriverRt)ioConn.Drivers.GetByDriverID(System.Convert.ToInt32(instrumentContact.DriverID));
                            if (driver != null)
                            {
                                // Drivers stay attached to the connection after Stop.
                                driver.Stop();
                            }
                        }
                    }

                }
            }
            return (true);

        }

        /// <summary>
        /// Writes pending edits in a fixed order: deletions of removed drivers first, then each
        /// driver's removed, new and changed parameters, then the driver row itself. Flags are
        /// cleared as each item is written, so a second call with no edits in between writes
        /// nothing.
        /// </summary>
        public static bool UpdateDatabase()
        {
            // Queries
            IDataReader reader = null;
            ConfigDriver cfgDriver = null;
            ConfigDriverParam cfgDriverParam = null;
            string sSql = string.Empty;

            if (s_colCfgRemDrivers != null)
            {
                foreach (object oDriver in s_colCfgRemDrivers)
                {
                    cfgDriver = (ConfigDriver)oDriver;
                    if (cfgDriver != null)
                    {
                        // Lets delete the drivers parameters from the database
                        sSql = "DELETE FROM driver_param WHERE driver_id = " + cfgDriver.DriverID;
                        DortaTra.Database.Database.DatabaseServices.DB.Main.SqlExecute(sSql);

                        // then the driver is deleted
                        sSql = "DELETE FROM driver WHERE id = " + cfgDriver.DriverID;
                        DortaTra.Database.Database.DatabaseServices.DB.Main.SqlExecute(sSql);
                    }
                }
                // Cleared after the loop, so each queued driver is deleted only once.
                s_colCfgRemDrivers.Clear();
            }

            foreach (object oDriver in Drivers)
            {
                cfgDriver = (ConfigDriver)oDriver;
                if (cfgDriver != null)
                {
                    if (cfgDriver.RemovedParameters != null)
                    {
                        foreach (object oDriverParam in cfgDriver.RemovedParameters)
                        {
                            cfgDriverParam = (DortaTra.DataStructures.Instrumentation.Drivers.ConfigDriverParam)oDriverParam;
                            // A parameter still marked IsNew was never saved and has no row, so
                            // only saved parameters get a DELETE.
                            if ((cfgDriverParam != null) && (cfgDriverParam.IsNew == false))
                            {
                                sSql = "DELETE FROM driver_param WHERE id = " + cfgDriverParam.ParamID;
                                DortaTra.Database.Database.DatabaseServices.DB.Main.SqlExecute(sSql);
                            }
                        }
                        cfgDriver.RemovedParameters.Clear();
                    }

                    if (cfgDriver.Parameters != null)
                    {
                        foreach (object oDriverParam in cfgDriver.Parameters)
                        {
                            cfgDriverParam = (DortaTra.DataStructures.Instrumentation.Drivers.ConfigDriverParam)oDriverParam;
                            if (cfgDriverParam != null)
                            {
                                if (cfgDriverParam.IsNew)
                                {
                                    sSql = "INSERT INTO driver_param (driver_id, name, val) VALUES (" +
                                        cfgDriverParam.DriverID + ", " +
                                        DortaTra.Database.Database.DatabaseServices.DB.Main.Convert.StringToSql(cfgDriverParam.Key) + ", " +
                                        DortaTra.Database.Database.DatabaseServices.DB.Main.Convert.StringToSql(cfgDriverParam.Value) + ")";
                                    DortaTra.Database.Database.DatabaseServices.DB.Main.SqlExecute(sSql);

                                    //Grab the database param ID
                                    sSql = "SELECT id FROM driver_param WHERE driver_id = " + cfgDriverParam.DriverID +
                                        " AND name = " + DortaTra.Database.Database.DatabaseServices.DB.Main.Convert.StringToSql(cfgDriverParam.Key);

                                    reader = DortaTra.Database.Database.DatabaseServices.DB.Main.SqlSelect(sSql);
                                    if (reader != null)
                                    {
                                        if (reader.Read())
                                        {
                                            cfgDriverParam.ParamID = reader.GetInt32(0);
                                        }
                                        reader.Close();
                                        reader.Dispose();
                                    }

                                    // Flags are cleared so the next UpdateDatabase skips this
                                    // parameter until it changes again.
                                    cfgDriverParam.IsNew = false;
                                    cfgDriverParam.WasModified = false;
                                }
                                else if (cfgDriverParam.WasModified)
                                {
                                    sSql = "UPDATE driver_param SET driver_id = " + cfgDriverParam.DriverID +
                                        ", name = " + DortaTra.Database.Database.DatabaseServices.DB.Main.Convert.StringToSql(cfgDriverParam.Key) +
                                        ", val = " + DortaTra.Database.Database.DatabaseServices.DB.Main.Convert.StringToSql(cfgDriverParam.Value) +
                                        " WHERE id = " + cfgDriverParam.ParamID;
                                    DortaTra.Database.Database.DatabaseServices.DB.Main.SqlExecute(sSql);

                                    cfgDriverParam.WasModified = false;
                                }
                            }
                        }
                    }

                    if (cfgDriver.IsNew)
                    {
                        // The id is written explicitly, so the row gets the same id that this
                        // driver's parameters were just saved with.
                        sSql = "INSERT INTO driver (id, type, is_shared) VALUES (" +
                            cfgDriver.DriverID + ", " +
                            cfgDriver.DriverType.Int16ID.ToString() + ", " +
                            DortaTra.Database.Database.DatabaseServices.DB.Main.Convert.BoolToSql(cfgDriver.Shared) + ")";
                        DortaTra.Database.Database.DatabaseServices.DB.Main.SqlExecute(sSql);

                        cfgDriver.IsNew = false;
                        cfgDriver.WasModified = false;
                    }
                    else if (cfgDriver.WasModified)
                    {
                        // The row is found by the driver's current id, and type and sharing are
                        // rewritten from the config.
                        sSql = "UPDATE driver SET id = " + cfgDriver.DriverID +
                            ", type = " + cfgDriver.DriverType.Int16ID.ToString() +
                            ", is_shared = " + DortaTra.Database.Database.DatabaseServices.DB.Main.Convert.BoolToSql(cfgDriver.Shared) +
                            " WHERE id = " + cfgDriver.DriverID;
                        DortaTra.Database.Database.DatabaseServices.DB.Main.SqlExecute(sSql);

                        cfgDriver.WasModified = false;
                    }
                }
            }

            return (true);
        }


        // ********…***************
        // Properties
        // ********…***************
        public static DortaTra.Database.Instrumentation.Drivers.ConfigDriverCollection Drivers { get { return s_colCfgDrivers; } }
        /// <summary>
        /// Returns the lowest unused id at or above the last value returned, starting from 1. The
        /// counter only grows, so ids freed by a removal are not reused. Example: with drivers 1, 2
        /// and 4 present, the first read returns 3; if 3 is then added, the next read moves past 3
        /// and 4 and returns 5. Reading does not reserve the id, so two reads before an Add return
        /// the same value.
        /// </summary>
        public static int NewDriverID
        {
            get
            {
                while (NewDriverID_iNewID == -1 || Drivers[NewDriverID_iNewID] != null)
                {
                    ++NewDriverID_iNewID;
                }
                return NewDriverID_iNewID;
            }
        }



        // ********…***************
        // Private Methods
        // ********…***************
        private static void s_colCfgDrivers_ClearingItems(object sender, EventArgs e)
        {
            // Forwards every driver still in the collection to the RemovedItem handler, so
            // clearing queues saved drivers for deletion just as single removals do.
            ConfigDriver cfgDriver = null;

            if (sender == null)
            {
                return;
            }

            // Only a ConfigDriverCollection can be enumerated here; any other sender is ignored.
            if (!(sender is DortaTra.Database.Instrumentation.Drivers.ConfigDriverCollection))
            {
                return;
            }

            // Add all items in the collection to the remove collection
            foreach (object o in (DortaTra.Database.Instrumentation.Drivers.ConfigDriverCollection)sender)
            {
                cfgDriver = (ConfigDriver)o;
                s_colCfgDrivers_RemovedItem(sender, new DataStructures.Instrumentation.Drivers.EventArgsConfigDriver(cfgDriver));
            }
        }

        private static void s_colCfgDrivers_RemovedItem(object sender, DataStructures.Instrumentation.Drivers.EventArgsConfigDriver e)
        {
            if (e == null)
            {
                return;
            }

            if (e.Driver == null)
            {
                return;
            }

            // A driver never saved has no row to delete, so only drivers with IsNew false are
            // queued.
            if (e.Driver.IsNew == false)
            {
                if (s_colCfgRemDrivers != null)
                {
                    s_colCfgRemDrivers.Add(e.Driver);
                }
            }
        }



        // ********…***************
        // Events
        // ********…***************
        public static event EventHandler<DataStructures.Instrumentation.Drivers.EventArgsRtLog> LoggingDriverEvent
        {
            // Subscriptions go to the private delegate, which IoConn_LoggingDriverEvent invokes
            // after each message is logged.
            add { LoggingDriverEventEvent += value; }
            remove { LoggingDriverEventEvent -= value; }
        }

        private static EventHandler<DataStructures.Instrumentation.Drivers.EventArgsRtLog> LoggingDriverEventEvent;

        /// <summary>
        /// Handles a driver log event from a connection. It builds one line from the contact's
        /// connection name, two-digit instrument address and message. CanSave then decides whether
        /// the line goes to the stored log or only to diagnostics, and subscribers are notified
        /// either way. A null sender or event, a missing driver or message, an empty message, or a
        /// driver without a contact config is dropped without logging.
        /// </summary>
        public static void IoConn_LoggingDriverEvent(object sender, DataStructures.Instrumentation.Drivers.EventArgsDriverLog e)
        {
            DortaTra.DataStructures.Instrumentation.IO.ConfigConn config = null;
            DortaTra.DataStructures.Instrumentation.Drivers.ConfigInstrumentContact instrumentContact = null;
            string sLog = string.Empty;

            if (sender == null || e == null)
            {
                return;
            }

            if (e.Driver == null || e.Message == null)
            {
                return;
            }

            if (e.Message.Length <= 0)
            {
                return;
            }

            instrumentContact = ((DriverRt)e.Driver).InstrumentContactConfig;
            if (instrumentContact == null)
            {
                return;
            }

            config = DortaTra.Database.Instrumentation.ConnectionServices.GetConnection(instrumentContact.ConnectionType, instrumentContact.ConnectionID);
            // The format receives the connection name, the address padded to two digits (5 becomes
            // "05") and the message, in that order.
            sLog = DortaTra.Core.Strings.LogRTDriverMessageFormat;
            // A contact whose connection is missing is logged with an empty connection name.
            sLog = string.Format(sLog, config != null ? config.Name : string.Empty, instrumentContact.InstrumentAddress.ToString("00"), e.Message);

            // Log driver error
            if (e.CanSave)
            {
                // Saved entries are attributed to the system user under the Driver entry type.
                DortaTra.Database.Database.LogServices.Write(NonUserNames.System, LogEntryType.Driver, sLog, false);
            }
            else
            {
                Logging.DiagnosticServices.Log(sLog);
            }

            if (LoggingDriverEventEvent != null)
            {
                // Subscribers get a null sender, the formatted line and the error flag, whichever
                // log path was taken.
                LoggingDriverEventEvent(null, new DataStructures.Instrumentation.Drivers.EventArgsRtLog(e.IsError, sLog));
            }
        }


        // ********…***************
        // Private Fields
        // ********…***************
        private static int NewDriverID_iNewID;               // Last used DriverID
        /// <summary>
        /// Replaced wholesale by Init, so the removal handlers must be attached to whichever
        /// instance is current.
        /// </summary>
        static private DortaTra.Database.Instrumentation.Drivers.ConfigDriverCollection s_colCfgDrivers;
        /// <summary>
        /// Readonly, so it is cleared in place rather than replaced. It holds saved drivers until
        /// UpdateDatabase issues their DELETE statements.
        /// </summary>
        private static readonly DortaTra.Database.Instrumentation.Drivers.ConfigDriverCollection s_colCfgRemDrivers;       // Removed drivers from collection
    }
}
