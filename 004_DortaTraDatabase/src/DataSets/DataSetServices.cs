/*
 * Holds the configured data sets in static collections and keeps them in step with the data_set
 * and data_status tables. Init rebuilds the data set, current data, location and data type
 * collections from the database and then attaches the collection handlers. After that, adding a
 * CurrentData first inserts its data_set row and stores the new ID, then hooks the item's events.
 * Events from individual CurrentData objects are re-raised through the static events with a null
 * sender. Removing or clearing CurrentData throws, and a change to any property whose key starts
 * with "units" reapplies default units to every current data set.
 */
using System;
using System.Data;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Locations;

namespace DortaTra.Database.DataSets
{
    /// <summary>
    /// Exposes services to retrieve data and manage data sources.
    /// </summary>
    public class DataSetServices
    {
        /// <summary>
        /// Configuration objects for every known data set; Items reads it through a read-only
        /// wrapper built on each access.
        /// </summary>
        private static ConfigDataSetCollection s_colDataSets;
        private static CurrentDataCollection s_colCurrentData;
        /// <summary>
        /// Locations and data types of the configured data sets, filled alongside s_colDataSets
        /// both in Init and when a CurrentData is added.
        /// </summary>
        private static LocationCollection s_colLocations;
        private static DataTypeCollection s_colDataTypes;

        /// <summary>
        /// Backing delegates for the public events below. Each raise checks for null first and
        /// passes null as the sender, so subscribers identify the data set through the event
        /// arguments.
        /// </summary>
        private static EventHandler<EventArgsCurrentData> AddedDataSetEvent;
        private static EventHandler<EventArgsDataSet> ModifiedDataSetEvent;
        private static EventHandler<EventArgsCurrentData> EndingCurrentDataUpdateEvent;
        private static EventHandler<EventArgsCurrentData> UpdatedCurrentDataEvent;
        private static EventHandler<EventArgsCurrentData> ReceivedCurrentDataEvent;
        private static EventHandler<EventArgsCurrentData> ChangedCurrentDataUnitsEvent;
        private static EventHandler<EventArgsCurrentData> ChangedCurrentDataStatusEvent;
        private static EventHandler<EventArgsCurrentData> ChangedCurrentDataCollectionTypeEvent;


        #region Event Declarations

        /// <summary>
        /// Occurs after a new DataSet object has been added to the collection.
        /// </summary>
        public static event EventHandler<EventArgsCurrentData> AddedDataSet
        {
            add { AddedDataSetEvent += value; }
            remove { AddedDataSetEvent -= value; }
        }

        /// <summary>
        /// Occurs after an existing DataSet has been modified after being added to the collection.
        /// </summary>
        public static event EventHandler<EventArgsDataSet> ModifiedDataSet
        {
            add { ModifiedDataSetEvent += value; }
            remove { ModifiedDataSetEvent -= value; }
        }

        /// <summary>
        /// Occurs when a CurrentData object is about to complete an update cycle.
        /// This allows everyone who may be interested in the update to do what
        /// they need to do before the CurrentData object is locked.
        /// </summary>
        public static event EventHandler<EventArgsCurrentData> EndingCurrentDataUpdate
        {
            add { EndingCurrentDataUpdateEvent += value; }
            remove { EndingCurrentDataUpdateEvent -= value; }
        }

        /// <summary>
        /// Occurs after the property CurrentData.Updated has been completed.
        /// </summary>
        public static event EventHandler<EventArgsCurrentData> UpdatedCurrentData
        {
            add { UpdatedCurrentDataEvent += value; }
            remove { UpdatedCurrentDataEvent -= value; }
        }

        /// <summary>
        /// Occurs after the property CurrentData.ReceivedCurrentData has been completed.
        /// </summary>
        public static event EventHandler<EventArgsCurrentData> ReceivedCurrentData
        {
            add { ReceivedCurrentDataEvent += value; }
            remove { ReceivedCurrentDataEvent -= value; }
        }

        /// <summary>
        /// Occurs after the property CurrentData.ChangedUnits has been completed.
        /// </summary>
        public static event EventHandler<EventArgsCurrentData> ChangedCurrentDataUnits
        {
            add { ChangedCurrentDataUnitsEvent += value; }
            remove { ChangedCurrentDataUnitsEvent -= value; }
        }

        /// <summary>
        /// Occurs after the property CurrentData.ChangedStatus has been completed.
        /// </summary>
        public static event EventHandler<EventArgsCurrentData> ChangedCurrentDataStatus
        {
            add { ChangedCurrentDataStatusEvent += value; }
            remove { ChangedCurrentDataStatusEvent -= value; }
        }

        /// <summary>
        /// Occurs after the property CurrentData.ChangedDataCollectionType has been completed.
        /// </summary>
        public static event EventHandler<EventArgsCurrentData> ChangedCurrentDataCollectionType
        {
            add { ChangedCurrentDataCollectionTypeEvent += value; }
            remove { ChangedCurrentDataCollectionTypeEvent -= value; }
        }

        #endregion Event Declarations


        /// <summary>
        /// Sets up empty collections so the static members work before Init, attaches the
        /// CurrentData collection handlers and subscribes to property changes. That subscription is
        /// not removed anywhere in this class.
        /// </summary>
        static DataSetServices()
        {
            s_colDataSets = new ConfigDataSetCollection();
            s_colLocations = new LocationCollection();
            s_colDataTypes = new DataTypeCollection();
            
            s_colCurrentData = new CurrentDataCollection();
            s_colCurrentData.AddingItem += m_colCurrentData_AddingItem;
            s_colCurrentData.AddedItem += m_colCurrentData_AddedItem;
            s_colCurrentData.RemovingItem += s_colCurrentData_RemovingItem;
            s_colCurrentData.Clearing += s_colCurrentData_Clearing;

            Properties.PropertyManager.ModifiedProperty += PropertyManager_ModifiedProperty;
        }


        private DataSetServices()
        {
        }


        /// <summary>
        /// Initializes the collection with all saved data sets.
        /// </summary>
        public static void Init()
        {
            // colData is filled before any collection handlers are attached, so adding the loaded
            // items does not run the INSERT in m_colCurrentData_AddingItem.
            CurrentDataCollection colData = null;
            ConfigDataSet config = null;
            CurrentData currentData = null;
            IDataReader rdrData = null;
            string sSQL = "";
            string sTemp = "";

            // update the schema if necessary...
            if (!Database.DatabaseServices.DB.Main.HasColumn("data_set", "aggregate_type"))
            {
                // Adds the aggregate_type column when the table lacks it; the SELECT below reads
                // that column, so this has to run first.
                Database.DatabaseServices.DB.Main.SqlExecute("ALTER TABLE data_set ADD aggregate_type VARCHAR(16)");
            }


            sSQL = "SELECT id, sensor_id, location_id, channel, data_type," +
                                " aggregate_type, units, is_virtual" +
                         " FROM data_set";
            rdrData = Database.DatabaseServices.DB.Main.SqlSelect(sSQL);
            // If the query yields no reader, the method returns before any collection is replaced.
            if (rdrData == null) { return; }

            s_colLocations = new LocationCollection();
            s_colDataTypes = new DataTypeCollection();
            s_colDataSets = new ConfigDataSetCollection();

            colData = new CurrentDataCollection();

            while (rdrData.Read())
            {
                // A NULL aggregate_type becomes an empty type string, while the other text columns
                // are read with GetString and must not be NULL.
                if (rdrData.IsDBNull(5))
                {
                    sTemp = "";
                }
                else
                {
                    sTemp = rdrData.GetString(5);
                }

                // Column order here is id, sensor_id, location_id, channel as a 16-bit value,
                // data_type, aggregate_type, units, is_virtual.
                config = new ConfigDataSet(rdrData.GetInt32(0), rdrData.GetInt32(1), rdrData.GetInt32(2), rdrData.GetInt16(3),
                                           new DataType(rdrData.GetString(4)),
                                           new DataStructures.DataSets.AggregateFunctionType(sTemp),
                                           new Units(rdrData.GetString(6)),
                                           rdrData.GetBoolean(7));
                // The same config object is also added to s_colDataSets below.
                currentData = new CurrentData(config);

                colData.Add(currentData);

                s_colDataSets.Add(config);

                // Event forwarding for each loaded item is hooked here directly, since
                // m_colCurrentData_AddedItem is not attached to colData.
                AddEventHandlersTo(currentData);

                // The location is looked up by LocationID in LocationServices.Items as that
                // collection stands at this moment.
                s_colLocations.Add(DortaTra.Database.Locations.LocationServices.Items[config.LocationID]);

                s_colDataTypes.Add(config.DataType);
            }

            rdrData.Close();
            rdrData.Dispose();

            // The loaded collection replaces the one from the static constructor and only then
            // gets the adding, added, removing and clearing handlers.
            s_colCurrentData = colData;
            s_colCurrentData.AddingItem += m_colCurrentData_AddingItem;
            s_colCurrentData.AddedItem += m_colCurrentData_AddedItem;
            s_colCurrentData.RemovingItem += s_colCurrentData_RemovingItem;
            s_colCurrentData.Clearing += s_colCurrentData_Clearing;

            /*
             * Now initialize the data_collection_type field and
             * the data_collection_state properties of each DataSet.
             */
            sSQL = "SELECT data_set_id, data_collection_type, port_sensor_id" +
                   " FROM data_status";
            rdrData = Database.DatabaseServices.DB.Main.SqlSelect(sSQL);
            if (rdrData != null)
            {
                while (rdrData.Read())
                {
                    // The row's data_set_id indexes the current data collection, and rows with no
                    // matching entry are skipped. Each matched set starts in the Stopped state
                    // with an empty message, and port_sensor_id is passed as the final argument.
                    currentData = s_colCurrentData[rdrData.GetInt32(0)];
                    if (currentData != null)
                    {
                        currentData.UpdateStatus(new DataCollectionType(rdrData.GetString(1)), DataCollectionState.Stopped, string.Empty, rdrData.GetInt32(2));
                    }
                }
                rdrData.Close();
                rdrData.Dispose();
            }
        }


        /// <summary>
        /// Causes the collection to update the DataSetServices.DataSet object with
        /// the ID number iDataSetID in the database.
        /// </summary>
        /// <param name="iDataSetID">
        /// The ID number of the data set in the database table.
        /// </param>
        /// <returns>
        /// Returns true if the operation succeeds.  If the item exists in the collection,
        /// but the update to the database fails, it returns false.
        /// </returns>
        public static bool UpdateDataSet(int iDataSetID)
        {
            // Only the units column is written; other ConfigDataSet fields are not saved by this
            // method.
            ConfigDataSet dataSet = null;
            string sSQL = "";


            if (s_colDataSets == null) { return false; }

            // The cast makes the lookup use the BaseConfigDataSetCollection indexer with the data
            // set ID.
            dataSet = ((BaseConfigDataSetCollection)s_colDataSets)[iDataSetID];
            if (dataSet == null) { return false; }

            sSQL = "UPDATE data_set SET units = " + Database.DatabaseServices.DB.Main.Convert.StringToSql(dataSet.Units.TypeString) + 
                   " WHERE id = " + iDataSetID.ToString();
            // A result of zero or less counts as failure, for example when no row has this id, and
            // ModifiedDataSet is then not raised.
            if (Database.DatabaseServices.DB.Main.SqlExecute(sSQL) <= 0)
            {
                return false;
            }

            if (ModifiedDataSetEvent != null)
            {
                ModifiedDataSetEvent(null, new EventArgsDataSet(dataSet));
            }

            return true;
        }


        /// <summary>
        /// Returns a collection of configured data sets.
        /// </summary>
        public static ReadOnlyConfigDataSetCollection Items
        {
            // Builds a new ReadOnlyConfigDataSetCollection over s_colDataSets on every call, so
            // each access inside a loop constructs another wrapper.
            get { return new ReadOnlyConfigDataSetCollection(s_colDataSets); }
        }


        /// <summary>
        /// Returns a collection of data sets currently being stored.
        /// </summary>
        public static CurrentDataCollection CurrentData
        {
            // Returns the live collection itself; its RemovingItem and Clearing handlers make
            // removal and clearing throw InvalidOperationException.
            get { return s_colCurrentData; }
        }


        /// <summary>
        /// Writes a status for every current data set attached to the given instrument contact,
        /// using one writer and one timestamp for all of them. A contact ID of -1 writes nothing.
        /// The contact ID and collection type are set on the writer once, and for each match the
        /// writer copies that set's configuration before writing.
        /// </summary>
        public static void UpdateInstrumentContactStatuses(int iInstrumentContactID,
                                                           DataCollectionType typeCollection,
                                                           DataCollectionState iCollectionState, string sErrorMessage)
        {
            DataSetWriter writer = new DataSetWriter();
            CurrentData data = null;
            DateTime dtStatusTime = DateTime.Now;

            if (iInstrumentContactID == -1) { return; }

            writer.InstrumentContactID = iInstrumentContactID;
            writer.DataCollectionType = typeCollection;

            // CurrentData here is the static property, so the loop walks the live collection.
            foreach (CurrentData o in CurrentData)
            {
                data = o;
                if (data.InstrumentContactID == iInstrumentContactID)
                {
                    writer.CopySettingsFrom(data.Config);
                    writer.WriteStatus(iCollectionState, sErrorMessage, dtStatusTime);
                }
            }
        }


        /// <summary>
        /// Writes a Stopped status with an empty message for every current data set on the given
        /// contact, with the writer's contact ID set to -1 and its collection type None. An input
        /// of -1 writes nothing.
        /// </summary>
        public static void ResetInstrumentContactStatuses(int iInstrumentContactID)
        {
            DataSetWriter writer = new DataSetWriter();
            CurrentData data = null;
            DateTime dtStatusTime = DateTime.Now;

            if (iInstrumentContactID == -1) { return; }

            writer.InstrumentContactID = -1;
            writer.DataCollectionType = DataCollectionTypes.None;

            foreach (CurrentData o in CurrentData)
            {
                data = o;
                if (data.InstrumentContactID == iInstrumentContactID)
                {
                    writer.CopySettingsFrom(data.Config);
                    writer.WriteStatus(DataCollectionState.Stopped, string.Empty, dtStatusTime);
                }
            }
        }


        /// <summary>
        /// Works like ResetInstrumentContactStatuses but skips sets contained in colData, so only
        /// sets on the contact that are missing from colData are stopped. colData is consulted only
        /// for sets on the contact, and must not be null once any set matches.
        /// </summary>
        public static void ResetInstrumentContactStatusesNotIn(int iInstrumentContactID, CurrentDataCollection colData)
        {
            DataSetWriter writer = new DataSetWriter();
            CurrentData data = null;
            DateTime dtStatusTime = DateTime.Now;

            if (iInstrumentContactID == -1) { return; }

            writer.InstrumentContactID = -1;
            writer.DataCollectionType = DataCollectionTypes.None;

            foreach (CurrentData o in CurrentData)
            {
                data = o;
                if ((data.InstrumentContactID == iInstrumentContactID) && (!colData.Contains(data)))
                {
                    writer.CopySettingsFrom(data.Config);
                    writer.WriteStatus(DataCollectionState.Stopped, string.Empty, dtStatusTime);
                }
            }
        }


        /// <summary>
        /// Returns a collection of all the locations used in the DataSetServices.DataSet collection.
        /// </summary>
        public static LocationCollection Locations
        {
            // Returns the live collection rather than a wrapper, unlike Items and DataTypes.
            get { return s_colLocations; }
        }


        /// <summary>
        /// Returns a collection of all the data types used in the DataSetServices.DataSet collection.
        /// </summary>
        public static ReadOnlyDataTypeCollection DataTypes
        {
            get { return new ReadOnlyDataTypeCollection(s_colDataTypes); }
        }


        /// <summary>
        /// Queries through DB.Data rather than DB.Main and returns true as soon as a single row
        /// comes back. Only points dated at or after the DateTime built in the query count, and a
        /// null reader yields false.
        /// </summary>
        public static bool DataExistsForDataSet(int iDataSetID)
        {
            IDataReader rdrData = null;
            string sSQL = "";
            bool bExists = false;

            sSQL = "SELECT 1" +
                   " FROM data_point" +
                   " WHERE data_set_id = " + iDataSetID.ToString() +
                   " AND date_time >= " + Database.DatabaseServices.DB.Data.Convert.DateTimeToSql(new DateTime(1970, 1, 1));
            rdrData = Database.DatabaseServices.DB.Data.SqlSelect(sSQL);
            if (rdrData != null)
            {
                if (rdrData.Read())
                {
                    bExists = true;
                }
                rdrData.Close();
                rdrData.Dispose();
            }

            return bExists;
        }


        /// <summary>
        /// GROUP BY gives one row per data_set_id present in data_point, and each ID is resolved
        /// through Items. IDs with no configured data set are left out, and a null reader or an
        /// empty result gives an empty collection.
        /// </summary>
        public static ConfigDataSetCollection GetDataSetsHavingData()
        {
            ConfigDataSetCollection colDataSets = new ConfigDataSetCollection();
            ConfigDataSet dataSet = null;
            IDataReader rdrData = null;
            string sSQL = "";

            sSQL = "SELECT data_set_id" +
                   " FROM data_point" +
                   " GROUP BY data_set_id";
            rdrData = Database.DatabaseServices.DB.Data.SqlSelect(sSQL);
            if (rdrData != null)
            {
                while (rdrData.Read())
                {
                    dataSet = Items[rdrData.GetInt32(0)];
                    if (dataSet != null)
                    {
                        colDataSets.Add(dataSet);
                    }
                }
                rdrData.Close();
                rdrData.Dispose();
            }

            return colDataSets;
        }


        #region Helper Methods

        /// <summary>
        /// Hooks per-item event forwarding on each CurrentData in the collection; a null collection
        /// is ignored.
        /// </summary>
        private static void AddEventHandlersTo(CurrentDataCollection colDataSets)
        {
            if (colDataSets == null) { return; }

            foreach (CurrentData o in colDataSets)
            {
                AddEventHandlersTo(o);
            }
        }


        /// <summary>
        /// Each call adds another subscription for all six handlers, so an object passed here twice
        /// would have its events forwarded twice.
        /// </summary>
        private static void AddEventHandlersTo(CurrentData data)
        {
            if (data == null) { return; }
            
            data.EndingUpdate += CurrentData_EndingUpdate;
            data.Updated += CurrentData_Updated;
            data.ReceivedCurrentData += CurrentData_ReceivedCurrentData;
            data.ChangedUnits += CurrentData_ChangedUnits;
            data.ChangedStatus += CurrentData_ChangedStatus;
            data.ChangedDataCollectionType += CurrentData_ChangedDataCollectionType;
        }

        #endregion Helper Methods


        #region Event Handlers / Raisers

        /// <summary>
        /// Runs before a CurrentData enters the collection. It inserts the data_set row, reads the
        /// generated id back into the configuration, and registers the configuration, its location
        /// and its data type. If the INSERT reports zero or fewer rows, the method returns and none
        /// of them are registered.
        /// </summary>
        private static void m_colCurrentData_AddingItem(object sender, EventArgsCurrentData e)
        {
            ConfigDataSet config = null;
            IDataReader rdrData = null;
            string sSQL = "";


            if (e == null) { return; }
            if (e.CurrentData == null) { return; }
            if (e.CurrentData.Config == null) { return; }

            config = e.CurrentData.Config;
            if (config == null) { return; }


            sSQL = "INSERT INTO data_set (sensor_id, location_id, data_type, aggregate_type, channel, units, is_virtual)" +
                   " VALUES (" + config.InstrumentID.ToString() + ", " + config.LocationID.ToString() + ", " +
                   Database.DatabaseServices.DB.Main.Convert.StringToSql(config.DataType.TypeString) + ", " +
                   Database.DatabaseServices.DB.Main.Convert.StringToSql(config.AggregateType.TypeString) + ", " + config.Channel.ToString() + ", " +
                   Database.DatabaseServices.DB.Main.Convert.StringToSql(config.Units.TypeString) + ", " +
                   Database.DatabaseServices.DB.Main.Convert.BoolToSql(config.IsVirtual(), true) + ")";
            if (Database.DatabaseServices.DB.Main.SqlExecute(sSQL) <= 0) { return; }

            // retrieve the ID number of the added data set
            sSQL = "SELECT id FROM data_set" +
                       " WHERE sensor_id = " + config.InstrumentID.ToString() +
                       " AND location_id = " + config.LocationID.ToString() +
                       " AND data_type = " + Database.DatabaseServices.DB.Main.Convert.StringToSql(config.DataType.TypeString) +
                       " AND aggregate_type = " + Database.DatabaseServices.DB.Main.Convert.StringToSql(config.AggregateType.TypeString) +
                       " AND channel = " + config.Channel.ToString();
            rdrData = Database.DatabaseServices.DB.Main.SqlSelect(sSQL);
            if (rdrData != null)
            {
                if (rdrData.Read())
                {
                    config.DataSetID = rdrData.GetInt32(0);
                }
                rdrData.Close();
                rdrData.Dispose();
            }

            s_colDataSets.Add(config);

            s_colLocations.Add(DortaTra.Database.Locations.LocationServices.Items[config.LocationID]);

            s_colDataTypes.Add(config.DataType);
        }


        /// <summary>
        /// Runs after the item is in the collection: hooks its event forwarding, then raises
        /// AddedDataSet with the same arguments.
        /// </summary>
        private static void m_colCurrentData_AddedItem(object sender, EventArgsCurrentData e)
        {
            if (e == null) { return; }
            if (e.CurrentData == null) { return; }

            AddEventHandlersTo(e.CurrentData);

            if (AddedDataSetEvent != null)
            {
                AddedDataSetEvent(null, e);
            }
        }


        /// <summary>
        /// Any removal attempt throws, so entries leave only when Init replaces the whole
        /// collection.
        /// </summary>
        private static void s_colCurrentData_RemovingItem(object sender, EventArgsCurrentData e)
        {
            throw new InvalidOperationException("You cannot remove items from the DataSetServices.CurrentData collection.");
        }


        private static void s_colCurrentData_Clearing(object sender, EventArgs e)
        {
            throw new InvalidOperationException("You cannot clear all items from the DataSetServices.CurrentData collection.");
        }


        /// <summary>
        /// These forwarders cast sender to CurrentData, which throws if the sender is some other
        /// type, and wrap it in EventArgsCurrentData for the matching static event.
        /// </summary>
        private static void CurrentData_EndingUpdate(object sender, EventArgs e)
        {
            if (EndingCurrentDataUpdateEvent != null)
            {
                EndingCurrentDataUpdateEvent(null, new EventArgsCurrentData((CurrentData)sender));
            }
        }


        private static void CurrentData_Updated(object sender, EventArgs e)
        {
            if (UpdatedCurrentDataEvent != null)
            {
                UpdatedCurrentDataEvent(null, new EventArgsCurrentData((CurrentData)sender));
            }
        }


        private static void CurrentData_ReceivedCurrentData(object sender, EventArgs e)
        {
            if (ReceivedCurrentDataEvent != null)
            {
                ReceivedCurrentDataEvent(null, new EventArgsCurrentData((CurrentData)sender));
            }
        }


        private static void CurrentData_ChangedUnits(object sender, EventArgs e)
        {
            if (ChangedCurrentDataUnitsEvent != null)
            {
                ChangedCurrentDataUnitsEvent(null, new EventArgsCurrentData((CurrentData)sender));
            }
        }


        private static void CurrentData_ChangedStatus(object sender, EventArgs e)
        {
            if (ChangedCurrentDataStatusEvent != null)
            {
                ChangedCurrentDataStatusEvent(null, new EventArgsCurrentData((CurrentData)sender));
            }
        }


        private static void CurrentData_ChangedDataCollectionType(object sender, EventArgs e)
        {
            if (ChangedCurrentDataCollectionTypeEvent != null)
            {
                ChangedCurrentDataCollectionTypeEvent(null, new EventArgsCurrentData((CurrentData)sender));
            }
        }

        #endregion Event Handlers / Raisers


        /// <summary>
        /// Any property whose key starts with "units" causes every current data set to be
        /// re-evaluated, not only those of one data type.
        /// </summary>
        private static void PropertyManager_ModifiedProperty(object sender, Properties.EventArgsProperty e)
        {
            CurrentData data = null;
            // This initial value is replaced on every loop pass before it is used.
            Units UnitsNew = new Units();

            if (e == null) { return; }
            if (e.Key == null) { return; }

            if (!e.Key.StartsWith("units")) { return; }

            foreach (CurrentData o in CurrentData)
            {
                data = o;
                if ((data != null) && (data.Config != null))
                {
                    // always get the default units for the data type.
                    // this way we guarantee that the user gets the units
                    // they want.
                    UnitsNew = UnitServices.GetDefault(data.Config.DataType);
                    // A default of None leaves the units alone, and a default equal to the current
                    // units skips the UpdateUnits call.
                    if ((!UnitsNew.Equals(UnitTypes.None)) && (!UnitsNew.Equals(data.Units)))
                    {
                        data.UpdateUnits(UnitsNew);
                    }
                }
            }
        }
    }
}
