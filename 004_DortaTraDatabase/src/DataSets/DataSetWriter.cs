namespace DortaTra.Database.DataSets {
    using System;
    using System.Data;
    using DortaTra.Core;
    using DortaTra.DataStructures.DataSets;
    using DortaTra.Database.Extensions;

    /// <summary>
    /// Used to help write CurrentData objects to the database.
    /// </summary>
    public class DataSetWriter : ICloneable {
        /// <summary>
        /// An ID of -1 means unset; GetOrCreateCurrentDataObject still builds a key from it, since
        /// only location and channel are checked there.
        /// </summary>
        private int m_iInstrumentID;
        private int m_iLocationID;
        private short m_siChannel;
        private DataType m_typeData;
        private AggregateFunctionType m_typeAggregate;
        private Units m_unitsData;
        private bool m_bIsVirtual;
        private int m_iInstrumentContactID;
        private DataCollectionType m_typeCollection;
        /// <summary>
        /// The writer owns this collection, and Clone gives each copy its own. Every successful
        /// WriteDataPoint or WriteStatus adds to it, and nothing here clears it.
        /// </summary>
        private CurrentDataCollection m_colDataSetsLastWritten = new CurrentDataCollection();


        /// <summary>
        /// Constructor accepting no arguments; used to help write CurrentData objects to the database.
        /// </summary>
        public DataSetWriter() {
            // These defaults leave the writer unable to create a data set until LocationID is set
            // to 1 or more and DataType has a non-empty type string.
            m_iInstrumentID=-1;
            m_iLocationID=-1;
            m_siChannel=0;
            m_typeData=DataTypes.None;
            m_typeAggregate=AggregateFunctionTypes.None;
            m_unitsData=UnitTypes.None;
            m_bIsVirtual=false;
            m_iInstrumentContactID=-1;
            m_typeCollection=DataCollectionTypes.None;
        }


        /// <summary>
        /// Constructor; used to help write CurrentData objects to the database.
        /// Also: creates and initializes a new DataSetWriter object to the specified CurrentData object.
        /// </summary>
        public DataSetWriter(CurrentData data) : this() {
            // If data or its Config is null, nothing is copied and every field keeps its default
            // value.
            CopySettingsFrom(data);
        }


        /// <summary>
        /// Constructor; used to help write CurrentData objects to the database.
        /// Also: creates and initializes a new DataSetWriter object to the specified ConfigDataSet object.
        /// </summary>
        public DataSetWriter(ConfigDataSet cfgDataSet) : this() {
            // These two values are not part of ConfigDataSet, so they are reset here; a null
            // config leaves all other fields at their defaults too.
            CopySettingsFrom(cfgDataSet);
            m_iInstrumentContactID=-1;
            m_typeCollection=DataCollectionTypes.None;
        }


        /// <summary>
        /// Gets or sets the instrument ID that will be used to create and write data.
        /// </summary>
        public int InstrumentID {
            get {
                return m_iInstrumentID;
            }
            set {
                m_iInstrumentID=value;
            }
        }


        /// <summary>
        /// Gets or sets the location ID that will be used to create and write data.
        /// </summary>
        public int LocationID {
            get {
                return m_iLocationID;
            }
            set {
                m_iLocationID=value;
            }
        }


        /// <summary>
        /// Gets or sets the channel that will be used to create and write data.
        /// </summary>
        public short InstrumentChannel {
            get {
                return m_siChannel;
            }
            set {
                m_siChannel=value;
            }
        }


        /// <summary>
        /// Gets or sets the data type that will be used to create and write data.
        /// </summary>
        public DataType DataType {
            get {
                return m_typeData;
            }
            set {
                m_typeData=value;
            }
        }


        /// <summary>
        /// Gets or sets the aggregate function type that will be used to create
        /// and write data.
        /// </summary>
        public AggregateFunctionType AggregateType {
            get {
                return m_typeAggregate;
            }
            set {
                m_typeAggregate=value;
            }
        }


        /// <summary>
        /// Gets or sets the units type that will be used to create and write data.
        /// </summary>
        public Units Units {
            get {
                return m_unitsData;
            }
            set {
                m_unitsData=value;
            }
        }


        /// <summary>
        /// Gets or sets the flag that determines whether a data set will store
        /// actual data points or is virtual.
        /// </summary>
        public bool VirtualFlag {
            get {
                return m_bIsVirtual;
            }
            set {
                m_bIsVirtual=value;
            }
        }


        /// <summary>
        /// Gets or sets the InstrumentContactID that will be used to create
        /// and write data.
        /// </summary>
        public int InstrumentContactID {
            get {
                return m_iInstrumentContactID;
            }
            set {
                m_iInstrumentContactID=value;
            }
        }


        /// <summary>
        /// Gets or sets the DataCollectionType that will be used to create
        /// and write data.
        /// </summary>
        public DataCollectionType DataCollectionType {
            get {
                return m_typeCollection;
            }
            set {
                m_typeCollection=value;
            }
        }


        /// <summary>
        /// Gets the CurrentDataCollection object defining the data sets that were
        /// last written to.
        /// </summary>
        public CurrentDataCollection DataSetsLastWrittenTo {
            get {
                return m_colDataSetsLastWritten;
            }
        }


        /// <summary>
        /// Clones the object.
        /// </summary>
        /// <returns>
        /// The cloned object.
        /// </returns>
        public object Clone() {
            // MemberwiseClone copies the value fields, but it would leave both writers sharing one
            // last-written collection.
            var clone=(DataSetWriter) MemberwiseClone();
            clone.m_colDataSetsLastWritten = new CurrentDataCollection();                       // Create new collection - otherwise is a shallow copy (just a reference)
            // The new list holds the same CurrentData references, so only the list itself is
            // independent.
            clone.m_colDataSetsLastWritten.AddRange(m_colDataSetsLastWritten);
            
            return clone;
        }


        /// <summary>
        /// Copies the configuration settings of the specified DataSet object to the
        /// properties of the DataSetWriter object.
        /// </summary>
        public void CopySettingsFrom(ConfigDataSet cfgDataSet) {
            // A null config is ignored and the current settings are kept, rather than being reset.
            if (cfgDataSet==null) {
                return;
            }
            m_iInstrumentID=cfgDataSet.InstrumentID;
            m_iLocationID=cfgDataSet.LocationID;
            m_siChannel=cfgDataSet.Channel;
            m_typeData=cfgDataSet.DataType;
            m_typeAggregate=cfgDataSet.AggregateType;
            m_unitsData=cfgDataSet.Units;
            m_bIsVirtual=cfgDataSet.IsVirtual();
        }


        /// <summary>
        /// Copies the configuration settings of the specified CurrentData object to the
        /// properties of the DataSetWriter object.
        /// </summary>
        public void CopySettingsFrom(CurrentData data) {
            if (data==null) {
                return;
            }
            if (data.Config==null) {
                return;
            }
            // This copies the config settings first, then the collection type and contact ID,
            // which only CurrentData carries.
            CopySettingsFrom(data.Config);
            m_typeCollection=data.DataCollectionType;
            m_iInstrumentContactID=data.InstrumentContactID;
        }


        /// <summary>
        /// Determines whether the data point specified by the timestamp exists in the database
        /// for the current data set configuration.
        /// </summary>
        public bool HasDataPoint(DateTime dtTimestamp) {
            // This looks the data set up by all five key parts, so a writer with a non-None
            // aggregate type never matches a data set that has no aggregate.
            return HasDataPoint(m_iInstrumentID,m_iLocationID,m_siChannel,m_typeData,m_typeAggregate,dtTimestamp);
        }


        /// <summary>
        /// Determines whether the data point with the specified timestamp exists in
        /// the database for a data set with the specified parameters.
        /// </summary>
        public static bool HasDataPoint(int iInstrumentID,
                                        int iLocationID,
                                        short siChannel,
                                        DataType typeData,
                                        DateTime dtTimeStamp) {
            // Without an aggregate argument, this matches only data sets whose aggregate type is
            // None.
            return HasDataPoint(iInstrumentID,iLocationID,siChannel,typeData,AggregateFunctionTypes.None,dtTimeStamp);
        }


        /// <summary>
        /// Determines whether the data point with the specified timestamp exists in
        /// the database for a data set with the specified parameters.
        /// </summary>
        public static bool HasDataPoint(int iInstrumentID,
                                        int iLocationID,
                                        short siChannel,
                                        DataType typeData,
                                        AggregateFunctionType typeAggregate,
                                        DateTime dtTimeStamp) {
            // If no data set matches, the lookup gives null, which the final overload turns into
            // false.
            return HasDataPoint(DataSetServices.Items.GetByParameters(iInstrumentID,iLocationID,siChannel,typeData,typeAggregate),
                                dtTimeStamp);
        }


        /// <summary>
        /// Determines whether the data point with the specified timestamp exists in
        /// the database for a data set with the specified dataset ID.
        /// </summary>
        public static bool HasDataPoint(int iDataSetID,
                                        DateTime dtTimeStamp) {
            return HasDataPoint(DataSetServices.Items[iDataSetID],
                                dtTimeStamp);
        }


        /// <summary>
        /// Determines whether the data point with the specified timestamp exists in
        /// the database for a data set with the specified configuration.
        /// </summary>
        public static bool HasDataPoint(ConfigDataSet cfgDataSet,
                                        DateTime dtTimestamp) {
            IDataReader reader=null;
            string sSQL="";
            bool bHasDataPoint=false;

            // An unknown data set counts as having no points; this is not treated as an error.
            if (cfgDataSet==null) {
                return false;
            }

            // Equality on date_time only matches if DateTimeToSql produces the same text that was
            // used when the point was inserted.
            sSQL="SELECT 1 FROM data_point WHERE data_set_id = "+cfgDataSet.DataSetID.ToString()+" AND date_time = "+Database.DatabaseServices.DB.Main.Convert.DateTimeToSql(dtTimestamp);

            reader=Database.DatabaseServices.DB.Main.SqlSelect(sSQL);
            // A null reader, meaning the query failed, is reported as "no point".
            if (reader!=null) {
                if (reader.Read()) {
                    bHasDataPoint=true;
                }
                reader.Close();
                reader.Dispose();
            }

            return bHasDataPoint;
        }


        /// <summary>
        /// Determines whether a record exists in the data_status table for the defined 
        /// CurrentData and DataSetWriter objects.
        /// </summary>
        public bool HasDataStatus() {
            // This looks the data set up by parameters, so a data set that has not yet been saved
            // and added to the service list has no status.
            var cfgDataSet=DataSetServices.Items.GetByParameters(m_iInstrumentID,
                                                                 m_iLocationID,
                                                                 m_siChannel,
                                                                 m_typeData,
                                                                 m_typeAggregate);
            if (cfgDataSet==null) {
                return false;
            }
            
            return HasDataStatus(cfgDataSet.DataSetID);
        }


        /// <summary>
        /// Determines whether a record exists in the data_status table for the
        /// defined dataset ID.
        /// </summary>
        public static bool HasDataStatus(int iDataSetID) {
            IDataReader reader=null;
            string sSQL="";
            bool bHasStatus=false;

            // The query checks existence only; any number of rows for the data set still gives
            // true.
            sSQL="SELECT 1 FROM data_status WHERE data_set_id = "+iDataSetID.ToString();

            reader=Database.DatabaseServices.DB.Main.SqlSelect(sSQL);
            if (reader!=null) {
                if (reader.Read()) {
                    bHasStatus=true;
                }
                reader.Close();
                reader.Dispose();
            }

            return bHasStatus;
        }


        /// <summary>
        /// Gets the timestamp of the most recent record for the specified dataset.  Returns
        /// a null value if no previous records exist.
        /// </summary>
        public static DateTime? GetLastRecordTimestamp(ConfigDataSet cfgDataSet) {
            // This passes the config's InstrumentID as the sensor ID. A null config gives a null
            // ID, and so a null result.
            return GetLastRecordTimestamp(cfgDataSet?.InstrumentID);
        }


        /// <summary>
        /// Gets the timestamp of the most recent record for the specified Sensor.  Returns
        /// a null value if no previous records exist.
        /// </summary>
        public static DateTime? GetLastRecordTimestamp(int? sensorId) {
            IDataReader reader=null;
            string sSQL="";
            DateTime? dt=null;

            // Without a sensor ID there is nothing to query, so the result is null.
            if (!sensorId.HasValue) { return dt; }

            // The result is the latest point across every data set of that sensor, not of a single
            // data set.
            sSQL=$@"Select dp.date_time 
From Data_Point dp, Data_Set ds
Where dp.data_set_id = ds.Id
And ds.sensor_id = {sensorId}
Order By dp.date_time Desc
Limit 1";

            reader=Database.DatabaseServices.DB.Main.SqlSelect(sSQL);
            if (reader != null) {
                if (reader.Read()) {
                    dt = reader.GetDateTime(0);
                }
                reader.Close();
                reader.Dispose();
            }

            return dt;
        }


        /// <summary>
        /// Writes a DataPoint object to the current data set and database.
        /// If the dataset of the writer's current values do not exist, the dataset will be created.
        /// </summary>
        /// <param name="dpValue">The DataPoint object to write.</param>
        public void WriteDataPoint(DataPoint dpValue) {
            CurrentData data=null;
            Status statusValue;
            string sSQL="";

            // MinValue marks a point that has no timestamp, and such points are dropped without
            // writing anything.
            if (dpValue.TimeStamp==DateTime.MinValue) {
                return;
            }

            data=GetOrCreateCurrentDataObject();
            if (data==null) {
                return;
            }
            
            // Before the first value after any other state, the data set is marked as Measuring.
            // That call may also create the data set.
            if (data.DataCollectionState!=DataCollectionState.Sampling) {
                WriteStatus(DataCollectionState.Sampling,dpValue.TimeStamp);
                // -1 still means the data set has no database ID; looking it up again picks up the
                // data set WriteStatus added to the cache.
                if (data.Config.DataSetID==-1) {
                    //
                    // This handles the unlikely - yet possible - case where WriteStatus created a new dataset,
                    // but it wasn't added to the CurrentDataSetCollection.  This will allow us to
                    // fetch the new dataset object.
                    //
                    data=GetOrCreateCurrentDataObject();
                    if (data == null) { return; }
                }
            }

            // The status is copied in the context of the data set's type before it is stored, so
            // the status written is this copy and not the caller's.
            statusValue=Status.Copy(data.Config.DataType,dpValue.Status);
            data.UpdateData(new DataPoint(dpValue.Value,dpValue.TimeStamp,statusValue),data.Config.Units);
            // The in-memory data is updated even for a data set that is new and still has an ID of
            // -1. It is then cached so the next lookup by key finds it.
            if (data.Config.DataSetID==-1) {
                DataSetServices.CurrentData.Add(data);
            }

            // Virtual data sets keep only the in-memory value; no row is written for them.
            if (!data.Config.IsVirtual()) {
                // Write data to database if is not a virtual data set...
                sSQL="INSERT INTO data_point (data_set_id, val, date_time, status) VALUES ("+
                        data.Config.DataSetID.ToString()+", "+
                        Database.DatabaseServices.DB.Main.Convert.FloatToSql(dpValue.Value)+", "+
                        Database.DatabaseServices.DB.Main.Convert.DateTimeToSql(dpValue.TimeStamp)+", "+
                        Convert.ToByte(statusValue.Value).ToString()+
                     ")";
                // If the insert affects no rows, the data set is not recorded as last written,
                // although memory was already updated.
                if (Database.DatabaseServices.DB.Main.SqlExecute(sSQL)<1) {
                    return;
                }
            }

            m_colDataSetsLastWritten.Add(data);
        }


        /// <summary>
        /// Writes the DataCollectionState of the most recent accessed CurrentData
        /// object.
        /// </summary>
        public void WriteStatus(DataCollectionState iCollectionState) {
            // Uses the current local time as the status timestamp.
            WriteStatus(iCollectionState,string.Empty,DateTime.Now);
        }


        /// <summary>
        /// Same as the full overload, with an empty error message.
        /// </summary>
        public void WriteStatus(DataCollectionState iCollectionState,DateTime dtTimestamp) {
            WriteStatus(iCollectionState,string.Empty,dtTimestamp);
        }


        /// <summary>
        /// Same as the full overload, stamped with the current local time.
        /// </summary>
        public void WriteStatus(DataCollectionState iCollectionState,string sErrorMessage) {
            WriteStatus(iCollectionState,sErrorMessage,DateTime.Now);
        }


        /// <summary>
        /// Updates the status in memory, then inserts or updates the data_status row, which is
        /// keyed by data_set_id.
        /// </summary>
        public void WriteStatus(DataCollectionState iCollectionState,string sErrorMessage,DateTime dtTimestamp) {
            CurrentData data=null;
            string sSQL="";
            
            data=GetOrCreateCurrentDataObject();
            if (data==null) {
                return;
            }

            // The collection type and contact ID come from the writer, not from the cached data
            // set.
            data.UpdateStatus(m_typeCollection,iCollectionState,sErrorMessage,m_iInstrumentContactID,dtTimestamp);
            if (data.Config.DataSetID==-1) {
                DataSetServices.CurrentData.Add(data);
            }
            
            // HasDataStatus looks the data set up by the writer's parameters. For a data set not
            // yet known there, it is false, so an INSERT is used.
            if (HasDataStatus()) {
                sSQL="UPDATE data_status SET "+
                     "data_collection_type = "+Database.DatabaseServices.DB.Main.Convert.StringToSql(m_typeCollection.TypeString)+", "+
                     "port_sensor_id = "+m_iInstrumentContactID.ToString()+" "+
                     "WHERE data_set_id = "+data.Config.DataSetID.ToString();
            } else {
                // For a data set still at -1 this inserts a row with data_set_id -1.
                sSQL="INSERT INTO data_status (data_set_id, data_collection_type, port_sensor_id) VALUES ("+
                     data.Config.DataSetID.ToString()+", "+
                     Database.DatabaseServices.DB.Main.Convert.StringToSql(m_typeCollection.TypeString)+", "+
                     m_iInstrumentContactID.ToString()+
                     ")";
            }
            // The result is ignored, so the data set is recorded as last written even if the SQL
            // fails.
            Database.DatabaseServices.DB.Main.SqlExecute(sSQL);

            m_colDataSetsLastWritten.Add(data);
        }


        /// <summary>
        /// Returns the cached CurrentData for the writer's key, or an unsaved one with ID -1. It
        /// returns null when the channel is negative, the type string is empty, or the location is
        /// below 1.
        /// </summary>
        public CurrentData GetOrCreateCurrentDataObject() {
            DataSetKey key=null;
            CurrentData data=null;


            if (m_siChannel<0) {
                return null;
            }
            if (m_typeData.TypeString.Length<=0) {
                return null;
            }

            if (m_iLocationID<1) {
                return null;
            }

            key=new DataSetKey(m_iInstrumentID,m_iLocationID,m_siChannel,m_typeData,m_typeAggregate);
            data=DataSetServices.CurrentData[key];
            if (data==null) {
                //
                // Data set not found in current data sets cache collection...
                //
                data=new CurrentData(new ConfigDataSet(-1,key,m_unitsData,m_bIsVirtual));
            } else if (!data.Config.Units.Equals(m_unitsData)) {
                // The writer's units take priority, and the stored data set is updated to match
                // them.
                data.Config.Units=m_unitsData;
                DataSetServices.UpdateDataSet(data.Config.DataSetID);
            }

            return data;
        }

    }
}
