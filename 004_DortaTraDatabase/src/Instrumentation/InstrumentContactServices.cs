/*
 * Keeps the in-memory set of instrument contacts, loads it from the port_sensor table and writes
 * changes back, and connects each contact to the runtime drivers that serve it. Init fills the
 * contact collection and creates one real-time status per contact. Removing a contact from that
 * collection frees its unshared driver config and, if the contact was already stored, queues it in
 * a second collection. RemoveFlaggedInstrumentContacts then detaches the queued drivers from their
 * connections, and UpdateDatabase deletes the queued rows, inserts new contacts and updates
 * modified ones. The other public methods look up runtime drivers through ConnectionServices, or
 * start and stop validating and sampling on them.
 */
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.DataStructures.Instrumentation.IO;
using DortaTra.Database.Database;
using DortaTra.Database.Statuses;
using DortaTra.Database.Instrumentation.Drivers;
using DortaTra.Database.Instrumentation.IO;
using System;
using System.Collections.Generic;

namespace DortaTra.Database.Instrumentation
{
    public class InstrumentContactServices
    {
        #region Events
        /// <summary>
        /// Private backing delegates for the three public events. The events are static, so every
        /// raise passes null as the sender and the contact travels in the event args.
        /// </summary>
        private static EventHandler<EventArgsConfigInstrumentContact> AddedInstrumentContactEvent;
        private static EventHandler<EventArgsConfigInstrumentContact> ModifiedInstrumentContactEvent;
        private static EventHandler<EventArgsConfigInstrumentContact> RemovedInstrumentContactEvent;

        /// <summary>
        /// Raised by UpdateDatabase after a new contact's row has been inserted.
        /// </summary>
        public static event EventHandler<EventArgsConfigInstrumentContact> AddedInstrumentContact
        {
            add { AddedInstrumentContactEvent += value; }
            remove { AddedInstrumentContactEvent -= value; }
        }
        /// <summary>
        /// Raised by UpdateDatabase after an UPDATE, and by the validating and sampling methods
        /// whenever a matching contact's connection, IO connection and driver config all resolve.
        /// </summary>
        public static event EventHandler<EventArgsConfigInstrumentContact> ModifiedInstrumentContact
        {
            add { ModifiedInstrumentContactEvent += value; }
            remove { ModifiedInstrumentContactEvent -= value; }
        }
        /// <summary>
        /// Raised by UpdateDatabase after a queued contact's row has been deleted, before its
        /// real-time status is removed.
        /// </summary>
        public static event EventHandler<EventArgsConfigInstrumentContact> RemovedInstrumentContact
        {
            add { RemovedInstrumentContactEvent += value; }
            remove { RemovedInstrumentContactEvent -= value; }
        }
        #endregion


        /// <summary>
        /// Live contact collection. The static constructor creates it and Init replaces it; only
        /// the replacement made by Init gets new handlers attached.
        /// </summary>
        private static ConfigInstrumentContactCollection s_colCfgContacts;
        /// <summary>
        /// Stored contacts that were removed from the live collection, waiting for
        /// RemoveFlaggedInstrumentContacts and UpdateDatabase. Init and UpdateDatabase empty it.
        /// </summary>
        private static readonly ConfigInstrumentContactCollection s_colCfgRemContacts;
        /// <summary>
        /// Returns whichever collection was installed last. A reference taken before Init still
        /// points to the old collection.
        /// </summary>
        public static ConfigInstrumentContactCollection InstrumentContacts
        {
            get { return s_colCfgContacts; }
        }

        /// <summary>
        /// Next candidate ID. It keeps its value between calls, so the search never goes back to
        /// IDs below it that become free later.
        /// </summary>
        private static int NewInstrumentContactID_iNewID = 1;
        public static int NewInstrumentContactID
        {
            // Moves forward past -1 and past every ID already in the collection, but does not
            // reserve the result. With contacts 1, 2 and 4 it returns 3, and it keeps returning 3
            // until a contact with ID 3 is added.
            get
            {
                while ((NewInstrumentContactID_iNewID == -1) || (InstrumentContacts[NewInstrumentContactID_iNewID] != null))
                {
                    NewInstrumentContactID_iNewID++;
                }
                return NewInstrumentContactID_iNewID;
            }
        }
        /// <summary>
        /// Builds a display name made of the connection name, a backslash, and the instrument
        /// address placed into the InstrumentAddressNumber format string. An unknown contact or an
        /// unresolved connection gives an empty string.
        /// </summary>
        public static string GetInstrumentContactName(int iContactID)
        {
            ConfigConn objCfgConn = null;
            ConfigInstrumentContact objCfgContact = null;
            string sReturn = string.Empty;

            objCfgContact = InstrumentContacts[iContactID];
            if (objCfgContact == null)
            {
                return string.Empty;
            }

            objCfgConn = ConnectionServices.GetConnection(objCfgContact.ConnectionType, objCfgContact.ConnectionID);
            if (objCfgConn == null)
            {
                return string.Empty;
            }

            sReturn = Convert.ToString(Core.Strings.InstrumentAddressNumber);
            // The "00" format pads the address to at least two digits, so address 5 becomes "05"
            // and 123 stays "123".
            sReturn = objCfgConn.Name + @"\" + string.Format(sReturn, objCfgContact.InstrumentAddress.ToString("00"));

            return sReturn;
        }
        /// <summary>
        /// Searches every IO connection collection, then each IO connection's drivers, and returns
        /// the status of the first runtime driver whose InstrumentContactID equals the argument.
        /// Returns null if no driver matches or no collections exist.
        /// </summary>
        public static InstrumentContactStatus GetInstrumentContactStatus(int iContactID)
        {
            IoConnCollection objIoCollection = null;
            IoConn objIO = null;
            DriverRt objDriver = null;

            IEnumerable<IoConnCollection> coll = ConnectionServices.IoConnCollections;
            if (coll != null)
            {
                foreach (IoConnCollection item in coll)
                {
                    objIoCollection = item;
                    if (objIoCollection != null)
                    {
                        foreach (var v in objIoCollection)
                        {
                            objIO = (IoConn)v;
                            if ((objIO != null) && (objIO.Drivers != null))
                            {
                                foreach (var j in objIO.Drivers)
                                {
                                    objDriver = (DriverRt)j;
                                    if ((objDriver != null) && (iContactID == objDriver.InstrumentContactID))
                                    {
                                        return objDriver.InstrumentContactStatus;
                                    }
                                }
                            }
                        }
                    }
                }
            }            

            return null;
        }
        /// <summary>
        /// Unlike GetInstrumentContactStatus, this matches on the InstrumentID held in the driver's
        /// status, not on a contact ID, and it returns the driver itself. The search order is the
        /// same, and the first match wins.
        /// </summary>
        public static DriverRt GetInstrumentDriver(int iInstrumentID)
        {
            IoConnCollection objIoCollection = null;
            IoConn objIO = null;
            DriverRt objDriver = null;

            IEnumerable<IoConnCollection> coll = ConnectionServices.IoConnCollections;
            if (coll != null)
            {
                foreach (IoConnCollection item in coll)
                {
                    objIoCollection = item;
                    if (objIoCollection != null)
                    {

                        foreach (var v in objIoCollection)
                        {
                            objIO = (IoConn)v;
                            if ((objIO != null) && (objIO.Drivers != null))
                            {
                                foreach (var j in objIO.Drivers)
                                {
                                    objDriver = (DriverRt)j;
                                    if (objDriver != null)
                                    {
                                        // If the status is null, the null-conditional gives null,
                                        // which never equals an int, so drivers without a status
                                        // are skipped.
                                        if (objDriver.InstrumentContactStatus?.InstrumentID == iInstrumentID)
                                        {
                                            return objDriver;
                                        }
                                    }
                                }
                            }
                        }                       
                    }
                }
            }            

            return null;
        }


        /// <summary>
        /// Attaches the removal and clearing handlers, so contacts removed before Init still
        /// release their drivers and are queued for deletion.
        /// </summary>
        static InstrumentContactServices()
        {
            s_colCfgContacts = new ConfigInstrumentContactCollection();
            s_colCfgContacts.RemovedItem += s_colCfgContacts_RemovedItem;
            s_colCfgContacts.ClearingItems += s_colCfgContacts_ClearingItems;
            s_colCfgRemContacts = new ConfigInstrumentContactCollection();
        }
        #region Events
        /// <summary>
        /// Runs before the collection is emptied. It sends each contact through the single-removal
        /// handler, so Clear gets the same driver cleanup and deletion queueing as Remove.
        /// </summary>
        private static void s_colCfgContacts_ClearingItems(
            object sender,
            EventArgs e
        )
        {
            ConfigInstrumentContact i = null;

            if (sender == null)
            {
                return;
            }

            // Only a contact collection can be enumerated here. Any other sender is ignored.
            if ((sender is ConfigInstrumentContactCollection) == false)
            {
                return;
            }

            foreach (var j in ((ConfigInstrumentContactCollection)sender))
            {
                i = (ConfigInstrumentContact)j;
                s_colCfgContacts_RemovedItem(sender, new EventArgsConfigInstrumentContact(i));
            }
        }

        /// <summary>
        /// Handles one removed contact. It drops the contact's driver config unless other contacts
        /// share it, and it queues the contact for database deletion.
        /// </summary>
        private static void s_colCfgContacts_RemovedItem(
            object sender,
            EventArgsConfigInstrumentContact e
        )
        {
            ConfigDriver objCfgDriver = null;

            if (e == null)
            {
                return;
            }

            if (e.Config == null)
            {
                return;
            }

            objCfgDriver = DriverServices.Drivers[e.Config.DriverID];
            // A shared driver config stays in DriverServices, because other contacts still use it.
            if ((objCfgDriver != null) && !objCfgDriver.Shared)
            {
                DriverServices.Drivers.Remove(objCfgDriver.DriverID);
            }

            // Only contacts already stored in the database are queued. A contact still flagged
            // IsNew was never inserted, so it has no row to delete and it simply disappears.
            if (e.Config.IsNew == false && s_colCfgRemContacts != null)
            {
                s_colCfgRemContacts.Add(e.Config);
            }
        }
        #endregion

        /// <summary>
        /// Builds a new contact collection from port_sensor and adds a real-time status for each
        /// loaded contact. It then installs the collection and empties the removal queue.
        /// </summary>
        public static void Init()
        {
            System.Data.IDataReader objReader = null;
            ConfigInstrumentContactCollection objCfgContacts;
            ConfigInstrumentContact objCfgContact;
            string sSql = string.Empty;
            ConfigStatusRealTimeInstrument objStatus = null;
            CurrentRealTimeInstrumentStatus objCurrentStatus = null;

            objCfgContacts = new ConfigInstrumentContactCollection();

            // The SELECT column order fixes the ordinals read below, 0 to 8. Reordering the
            // columns means changing every Get call to match.
            sSql = "SELECT id, port_id, port_type, enable, sensor_address, location_id, driver_id, bufferDL_enable, delete_buffer_enable";
            sSql = sSql + " FROM port_sensor";

            objReader = DatabaseServices.DB.Main.SqlSelect(sSql);
            if (objReader != null)
            {
                while (objReader.Read())
                {
                    objCfgContact = new ConfigInstrumentContact();
                    if (objCfgContact != null)
                    {
                        objCfgContact.ContactID = objReader.GetInt32(0);
                        objCfgContact.ConnectionID = objReader.GetInt32(1);
                        // port_type and enable are read as single bytes, and sensor_address as a
                        // 16-bit integer, so the column types must match these reader calls.
                        objCfgContact.ConnectionType = (ConnectionType)objReader.GetByte(2);
                        objCfgContact.Enabled = (objReader.GetByte(3) != 0);
                        objCfgContact.InstrumentAddress = Convert.ToInt32(objReader.GetInt16(4));
                        objCfgContact.LocationID = objReader.GetInt32(5);
                        objCfgContact.DriverID = objReader.GetInt32(6);

                        // bufferDL_enable may be NULL. A NULL counts as enabled, and only a stored
                        // value can turn the download off.
                        objCfgContact.DataBufferDownloadEnabled = true;

                        if (objReader.IsDBNull(7) == false)
                        {
                            objCfgContact.DataBufferDownloadEnabled = (objReader.GetByte(7) != 0);
                        }

                        // delete_buffer_enable may also be NULL, but here a NULL counts as
                        // disabled.
                        objCfgContact.DeleteDataBufferEnabled = false;

                        if (objReader.IsDBNull(8) == false)
                        {
                            objCfgContact.DeleteDataBufferEnabled = (objReader.GetByte(8) != 0);
                        }

                        // Loaded rows are marked as neither new nor modified, so UpdateDatabase
                        // does not insert or update them again until they change.
                        objCfgContact.IsNew = false;
                        objCfgContact.WasModified = false;

                        objCfgContacts.Add(objCfgContact);

                        // Each loaded contact gets a real-time status keyed by its contact ID.
                        // UpdateDatabase does the same for newly inserted contacts and removes the
                        // status when a contact is deleted.
                        objStatus = new ConfigStatusRealTimeInstrument(objCfgContact.ContactID);
                        objCurrentStatus = new CurrentRealTimeInstrumentStatus(objStatus);
                        StatusServices.RealTimeInstrumentStatuses.Add(objCurrentStatus);
                    }
                }

                objReader.Close();
                objReader.Dispose();
            }

            // Handlers are attached to the new collection, so later removals from it are queued
            // like removals from the original.
            s_colCfgContacts = objCfgContacts;
            s_colCfgRemContacts.Clear();
            s_colCfgContacts.RemovedItem += s_colCfgContacts_RemovedItem;
            s_colCfgContacts.ClearingItems += s_colCfgContacts_ClearingItems;
        }

        /// <summary>
        /// Drops all flagged contacts from their connections' drivers.
        /// </summary>
        public static bool RemoveFlaggedInstrumentContacts()
        {
            ConfigInstrumentContact objCfgContact = null;
            IoConnCollection objIoCollection = null;
            IoConn objIo = null;

            // Leaves the queue untouched, because UpdateDatabase still needs it to delete the
            // rows. This method must run before UpdateDatabase, which empties the queue.
            foreach (object i in s_colCfgRemContacts)
            {
                objCfgContact = (ConfigInstrumentContact)i;
                if (objCfgContact != null)
                {
                    // Only IO connections of the contact's connection type are searched. The first
                    // one with the matching connection ID loses the contact's driver, and the loop
                    // then stops.
                    objIoCollection = ConnectionServices.GetIoConnectionsByType(objCfgContact.ConnectionType);
                    if (objIoCollection != null)
                    {
                        foreach (object j in objIoCollection)
                        {
                            objIo = (IoConn)j;
                            if ((objIo != null) && (objIo.Config != null) && (objIo.Drivers != null))
                            {
                                if (objCfgContact.ConnectionID == objIo.Config.ConnectionID)
                                {
                                    objIo.Drivers.Remove(objCfgContact.DriverID);
                                    break;
                                }
                            }
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Executes SQL in the database which synchronizes the database with what's in memory.
        /// </summary>
        public static bool UpdateDatabase()
        {
            ConfigInstrumentContact objCfgContact = null;
            string sSql = string.Empty;

            // First phase: for each queued contact, delete its row, raise the Removed event, drop
            // its real-time status and reset its dataset statuses. The queue is emptied
            // afterwards, so a second call does not delete again.
            if (s_colCfgRemContacts != null)
            {
                foreach (object i in s_colCfgRemContacts)
                {
                    objCfgContact = (ConfigInstrumentContact)i;
                    if (objCfgContact != null)
                    {
                        sSql = "DELETE FROM port_sensor WHERE id = " + objCfgContact.ContactID.ToString();
                        DatabaseServices.DB.Main.SqlExecute(sSql);

                        if (RemovedInstrumentContactEvent != null)
                        {
                            RemovedInstrumentContactEvent(null, new EventArgsConfigInstrumentContact(objCfgContact));
                        }
                        StatusServices.RealTimeInstrumentStatuses.RemoveByInstrumentContactID(objCfgContact.ContactID);
                        DataSets.DataSetServices.ResetInstrumentContactStatuses(objCfgContact.ContactID);
                    }
                }
                s_colCfgRemContacts.Clear();
            }

            // Second phase: contacts flagged IsNew are inserted, and the rest are updated only if
            // WasModified is set. Resetting the flags after each statement means the next call
            // skips them unless they change again.
            foreach (object i in InstrumentContacts)
            {
                objCfgContact = (ConfigInstrumentContact)i;
                if (objCfgContact != null)
                {
                    if (objCfgContact.IsNew)
                    {
                        // The INSERT lists port_type before port_id, unlike the SELECT in Init.
                        // The values are given in the same order as this INSERT's column list.
                        sSql = "INSERT INTO port_sensor (id, port_type, port_id, enable, sensor_address, location_id, driver_id, bufferDL_enable, delete_buffer_enable) VALUES ("
                            + objCfgContact.ContactID.ToString() + ", " + Convert.ToByte(objCfgContact.ConnectionType).ToString() + ", " + objCfgContact.ConnectionID.ToString() + ", "
                            + DatabaseServices.DB.Main.Convert.BoolToSql(objCfgContact.Enabled) + ", " + objCfgContact.InstrumentAddress.ToString() + ", " + objCfgContact.LocationID.ToString() + ", "
                            + objCfgContact.DriverID.ToString() + ", " + DatabaseServices.DB.Main.Convert.BoolToSql(objCfgContact.DataBufferDownloadEnabled) + ", "
                            + DatabaseServices.DB.Main.Convert.BoolToSql(objCfgContact.DeleteDataBufferEnabled) + ")";
                        DatabaseServices.DB.Main.SqlExecute(sSql);

                        objCfgContact.IsNew = false;
                        objCfgContact.WasModified = false;

                        if (AddedInstrumentContactEvent != null)
                        {
                            AddedInstrumentContactEvent(null, new EventArgsConfigInstrumentContact(objCfgContact));
                        }

                        // A newly inserted contact gets its real-time status here, matching what
                        // Init does for loaded rows.
                        ConfigStatusRealTimeInstrument objStatus = new ConfigStatusRealTimeInstrument(objCfgContact.ContactID);
                        CurrentRealTimeInstrumentStatus objCurrentStatus = new CurrentRealTimeInstrumentStatus(objStatus);
                        StatusServices.RealTimeInstrumentStatuses.Add(objCurrentStatus);
                    }
                    else if (objCfgContact.WasModified)
                    {
                        sSql = "UPDATE port_sensor SET port_type = " + Convert.ToByte(objCfgContact.ConnectionType).ToString() + ", port_id = " + objCfgContact.ConnectionID.ToString()
                            + ", enable = " + DatabaseServices.DB.Main.Convert.BoolToSql(objCfgContact.Enabled) + ", sensor_address = " + objCfgContact.InstrumentAddress.ToString()
                            + ", location_id = " + objCfgContact.LocationID.ToString() + ", driver_id = " + objCfgContact.DriverID.ToString()
                            + ", bufferDL_enable = " + DatabaseServices.DB.Main.Convert.BoolToSql(objCfgContact.DataBufferDownloadEnabled) + ", delete_buffer_enable = "
                            + DatabaseServices.DB.Main.Convert.BoolToSql(objCfgContact.DeleteDataBufferEnabled)
                            + " WHERE id = " + objCfgContact.ContactID.ToString();
                        DatabaseServices.DB.Main.SqlExecute(sSql);

                        // IsNew is already false for this branch, so only the modified flag needs
                        // clearing.
                        objCfgContact.WasModified = false;

                        if (ModifiedInstrumentContactEvent != null)
                        {
                            ModifiedInstrumentContactEvent(null, new EventArgsConfigInstrumentContact(objCfgContact));
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Starts or stops validating on the driver of each matching instrument contact.
        /// </summary>
        /// <param name="cfgContactToChange">The instrument contact to match (ID, address, connection).</param>
        public static bool UpdateInstrumentContacts(ConfigInstrumentContact cfgContactToChange)
        {
            if (cfgContactToChange == null)
            {
                return false;
            }

            ConfigConn objConn = null;
            ConfigInstrumentContact objCfgContact = null;
            ConfigDriver objCfgDriver = null;
            IoConnCollection objIoCollection = null;
            IoConn objIo = null;
            DriverRt objDriver = null;

            foreach (var j in InstrumentContacts)
            {
                objCfgContact = (ConfigInstrumentContact)j;

                if ((objCfgContact != null) && (objCfgContact.ContactID == cfgContactToChange.ContactID)
                    && (objCfgContact.InstrumentAddress == cfgContactToChange.InstrumentAddress)
                    && (objCfgContact.ConnectionID == cfgContactToChange.ConnectionID)
                    && (objCfgContact.ConnectionType == cfgContactToChange.ConnectionType))
                {
                    objConn = ConnectionServices.GetConnection(objCfgContact.ConnectionType, objCfgContact.ConnectionID);
                    objIoCollection = ConnectionServices.GetIoConnectionsByType(objCfgContact.ConnectionType);
                    if (objIoCollection != null)
                    {
                        // The IO connection is looked up by connection ID inside the collection
                        // for the contact's connection type.
                        objIo = objIoCollection[objCfgContact.ConnectionID];
                    }
                    else
                    {
                        objIo = null;
                    }
                    objCfgDriver = DriverServices.Drivers[objCfgContact.DriverID];

                    // All three lookups must succeed before the runtime driver is touched or the
                    // event is raised. If any of them fails, the contact is skipped without
                    // notice.
                    if ((objConn != null) && (objCfgDriver != null) && (objIo != null))
                    {
                        objDriver = (DriverRt)objIo.Drivers.GetByDriverID(objCfgDriver.DriverID);

                        // Validating is changed only when the runtime driver exists and both the
                        // connection and the contact are enabled. The Modified event below is
                        // raised either way.
                        if ((objDriver != null) && (objConn.Enabled) && (objCfgContact.Enabled))
                        {
                            if (objCfgContact.Validating)
                            {
                                objDriver.StartValidating();
                            }
                            else
                            {
                                objDriver.StopValidating();
                            }
                        }

                        if (ModifiedInstrumentContactEvent != null)
                        {
                            ModifiedInstrumentContactEvent.Invoke(null, new EventArgsConfigInstrumentContact(objCfgContact));
                        }
                    }
                }
            }
            return true;
        }



        /// <summary>
        /// Works like UpdateInstrumentContacts, but first sets Enabled on the matching stored
        /// contact. Passing false therefore leaves the driver's validating state as it is and only
        /// raises the Modified event. Passing true applies the stored Validating flag.
        /// </summary>
        public static bool ForceUpdateInstrumentContactsEanable(ConfigInstrumentContact cfgContactToChange, bool enabled)
        {
            if(cfgContactToChange == null)
            {
                return false;
            }

            ConfigConn objConn = null;
            ConfigInstrumentContact objCfgContact = null;
            ConfigDriver objCfgDriver = null;
            IoConnCollection objIoCollection = null;
            IoConn objIo = null;
            DriverRt objDriver = null;

            foreach (var j in InstrumentContacts)
            {
                objCfgContact = (ConfigInstrumentContact)j;

                if ((objCfgContact != null) && (objCfgContact.ContactID == cfgContactToChange.ContactID)
                    && (objCfgContact.InstrumentAddress == cfgContactToChange.InstrumentAddress)
                    && (objCfgContact.ConnectionID == cfgContactToChange.ConnectionID)
                    && (objCfgContact.ConnectionType == cfgContactToChange.ConnectionType))
                {
                    // Enabled is set before the connection and driver lookups, so it changes even
                    // when those lookups fail and nothing else happens.
                    objCfgContact.Enabled = enabled;
                    objConn = ConnectionServices.GetConnection(objCfgContact.ConnectionType, objCfgContact.ConnectionID);
                    objIoCollection = ConnectionServices.GetIoConnectionsByType(objCfgContact.ConnectionType);
                    if (objIoCollection != null)
                    {
                        objIo = objIoCollection[objCfgContact.ConnectionID];
                    }
                    else
                    {
                        objIo = null;
                    }
                    objCfgDriver = DriverServices.Drivers[objCfgContact.DriverID];

                    if ((objConn != null) && (objCfgDriver != null) && (objIo != null))
                    {
                        objDriver = (DriverRt)objIo.Drivers.GetByDriverID(objCfgDriver.DriverID);

                        if ((objDriver != null) && (objConn.Enabled) && (objCfgContact.Enabled))
                        {
                            if (objCfgContact.Validating)
                            {
                                objDriver.StartValidating();
                            }
                            else
                            {
                                objDriver.StopValidating();
                            }
                        }

                        if (ModifiedInstrumentContactEvent != null)
                        {
                            ModifiedInstrumentContactEvent.Invoke(null, new EventArgsConfigInstrumentContact(objCfgContact));
                        }
                    }
                }
            }
            return true;
        }






        /// <summary>
        /// Uses the same matching and lookups as UpdateInstrumentContacts, but controls sampling,
        /// and only on drivers of type RtLorledorActiveCountSampler. The Modified event is still
        /// raised for drivers of any other type.
        /// </summary>
        public static bool UpdateRACDrivers(bool changeSampling, ConfigInstrumentContact cfgContactToChange)
        {
            if (cfgContactToChange == null)
            {
                return false;
            }

            ConfigConn objConn = null;
            ConfigInstrumentContact objCfgContact = null;
            ConfigDriver objCfgDriver = null;
            IoConnCollection objIoCollection = null;
            IoConn objIo = null;
            DriverRt objDriver = null;


            foreach (var j in InstrumentContacts)
            {
                objCfgContact = (ConfigInstrumentContact)j;

                if ((objCfgContact != null) && (objCfgContact.ContactID == cfgContactToChange.ContactID) 
                    && (objCfgContact.InstrumentAddress == cfgContactToChange.InstrumentAddress) 
                    && (objCfgContact.ConnectionID == cfgContactToChange.ConnectionID) 
                    && (objCfgContact.ConnectionType == cfgContactToChange.ConnectionType))
                {
                    objConn = ConnectionServices.GetConnection(objCfgContact.ConnectionType, objCfgContact.ConnectionID);
                    objIoCollection = ConnectionServices.GetIoConnectionsByType(objCfgContact.ConnectionType);
                    if (objIoCollection != null)
                    {
                        objIo = objIoCollection[objCfgContact.ConnectionID];
                    }
                    else
                    {
                        objIo = null;
                    }
                    objCfgDriver = DriverServices.Drivers[objCfgContact.DriverID];

                    if ((objConn != null) && (objCfgDriver != null) && (objIo != null))
                    {
                        objDriver = (DriverRt)objIo.Drivers.GetByDriverID(objCfgDriver.DriverID);

                        if ((objDriver != null) && (objConn.Enabled) && (objCfgContact.Enabled))
                        {
                            if (objCfgDriver.DriverType.ID == DriverTypeID.RtLorledorActiveCountSampler)
                            {
                                // When changeSampling is true, the stored Sampling flag chooses
                                // between start and stop. When it is false, the stored Pause flag
                                // chooses between pause and start. So resuming from a pause goes
                                // through StartSampling.
                                if (changeSampling)
                                {
                                    if (objCfgContact.Sampling)
                                    {
                                        objDriver.StartSampling();
                                    }
                                    else
                                    {
                                        objDriver.StopSampling();
                                    }
                                }
                                else
                                {
                                    if (objCfgContact.Pause)
                                    {
                                        objDriver.PauseSampling();
                                    }
                                    else
                                    {
                                        objDriver.StartSampling();
                                    }
                                }
                            }
                        }
                        if (ModifiedInstrumentContactEvent != null)
                        {
                            ModifiedInstrumentContactEvent.Invoke(null, new EventArgsConfigInstrumentContact(objCfgContact));
                        }
                    }
                }
            }
            return true;
        }
    }
}
