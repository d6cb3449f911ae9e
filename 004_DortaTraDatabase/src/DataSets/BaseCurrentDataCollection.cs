namespace DortaTra.Database.DataSets {
    using System.Collections;
    using System.Collections.Generic;
    using DortaTra.Core;
    using DortaTra.DataStructures.DataSets;
    using Bribelio.Core.Collections;


    /// <summary>
    /// Represents a collection of CurrentData objects.
    /// </summary>
    public class BaseCurrentDataCollection : IEnumerable<CurrentData> {
        /// <summary>
        /// These three structures hold the same items and must be kept in step; subclasses fill
        /// them.
        /// </summary>
        protected List<CurrentData> m_listItems;
        protected Dictionary<int,CurrentData> m_dictionaryItemsByID;
        protected Dictionary<DataSetKey,CurrentData> m_dictionaryItemsByKey;


        /// <summary>
        /// Default constructor for CurrentDataCollection.
        /// </summary>
        public BaseCurrentDataCollection() {
            // 256 is only the starting capacity; the collections grow past it.
            m_listItems=new List<CurrentData>(256);
            m_dictionaryItemsByID=new Dictionary<int,CurrentData>(256);
            m_dictionaryItemsByKey=new Dictionary<DataSetKey,CurrentData>(256);
        }


        /// <summary>
        /// Copy constructor for CurrentDataCollection; used to create an inherited
        /// collection with a reference to a parent collection.
        /// </summary>
        public BaseCurrentDataCollection(BaseCurrentDataCollection collection) {
            // This shares, rather than copies, the parent's storage, so a change through either
            // collection shows in both.
            m_listItems=collection.m_listItems;
            m_dictionaryItemsByID=collection.m_dictionaryItemsByID;
            m_dictionaryItemsByKey=collection.m_dictionaryItemsByKey;
        }


        /// <summary>
        /// Indexer that will look up a CurrentData object by its DataSetID.  Returns null
        /// if not found.
        /// </summary>
        public CurrentData this[int iDataSetID] {
            get {
                CurrentData data=null;

                // An unknown ID gives null rather than throwing an exception.
                m_dictionaryItemsByID.TryGetValue(iDataSetID,out data);
                
                return data;
            }
        }


        /// <summary>
        /// Indexer that will look up a CurrentData object by its DataSetKey.  Returns null
        /// if not found.
        /// </summary>
        public CurrentData this[DataSetKey key] {
            get {
                CurrentData data=null;

                // A null key would make Dictionary throw, so it gives null instead.
                if (key!=null) {
                    m_dictionaryItemsByKey.TryGetValue(key,out data);
                }

                return data;
            }
        }


        /// <summary>
        /// Gets a CurrentData object by the specified data set parameters.  Returns null
        /// if not found.
        /// </summary>
        public CurrentData GetByParameters(int iInstrumentID,int iLocationID,short siChannel,DataType typeData) {
            DataSetKey key=new DataSetKey(iInstrumentID,iLocationID,siChannel,typeData,AggregateFunctionTypes.None);

            return this[key];
        }


        /// <summary>
        /// Gets a CurrentData object by the specified data set parameters.  Returns null
        /// if not found.
        /// </summary>
        public CurrentData GetByParameters(int iInstrumentID,
                                           int iLocationID,
                                           short siChannel,
                                           DataType typeData,
                                           AggregateFunctionType typeAggregate) {
            DataSetKey key=new DataSetKey(iInstrumentID,iLocationID,siChannel,typeData,typeAggregate);

            return this[key];
        }


        /// <summary>
        /// Gets the number of items in the CurrentDataCollection.
        /// </summary>
        public int Count {
            get {
                return m_listItems.Count;
            }
        }


        /// <summary>
        /// Indicates whether the CurrentDataCollection contains the specified CurrentData object.
        /// </summary>
        public bool Contains(CurrentData data) {
            if (data==null) {
                return false;
            }
            if (data.Config==null) {
                return false;
            }

            // An unsaved data set (ID -1) is not in the by-ID dictionary, so it is matched by key
            // instead.
            if (data.Config.DataSetID==-1) {
                return ContainsDataSetKey(data.Config.DataSetKey);
            }

            return m_dictionaryItemsByID.ContainsKey(data.Config.DataSetID);
        }


        /// <summary>
        /// Indicates whether the CollectionCollection contains a CurrentData object based on
        /// the specified DataSetID.
        /// </summary>
        public bool ContainsDataSetID(int iDataSetID) {
            return m_dictionaryItemsByID.ContainsKey(iDataSetID);
        }


        /// <summary>
        /// Indicates whether the CurrentDataCollection contains a CurrentData object based on
        /// the specified DataSetKey.
        /// </summary>
        public bool ContainsDataSetKey(DataSetKey key) {
            if (key==null) {
                return false;
            }

            return m_dictionaryItemsByKey.ContainsKey(key);
        }


        /// <summary>
        /// Gets a StringSet of data collection error messages for the CurrentData objects.
        /// </summary>
        public StringSet GetDataCollectionErrorMessages() {
            // StringSet gathers the messages from all failed data sets.
            StringSet set=new StringSet();
            CurrentData data=null;

            foreach (var d in this) {
                data=d;
                if (data!=null) {
                    if (data.HasDataCollectionFailed()) {
                        set.Add(data.DataCollectionErrorMessage);
                    }
                }
            }

            return set;
        }


        /// <summary>
        /// Gets a StringSet of bad data point (a.k.a. bad measurement) messages for the
        /// CurrentData objects that have and have last written the data point.
        /// </summary>
        public StringSet GetMeasurementErrorMessages() {
            StringSet set=new StringSet();
            CurrentData data=null;

            foreach (var d in this) {
                data=d;
                if (data!=null) {
                    // Only data sets holding a point are checked, since DataPoint may be unset
                    // otherwise.
                    if (data.HasDataPoint()) {
                        if (data.DataPoint.Status.IsBad()) {
                            set.AddRange(data.DataPoint.Status.BadStatusMessages);
                        }
                    }
                }
            }

            return set;
        }


        /// <summary>
        /// Returns an IEnumerator interface to iterate through the list of config objects.
        /// </summary>
        public IEnumerator<CurrentData> GetEnumerator() {
            return GetEnumerator2();
        }


        /// <summary>
        /// Returns an IEnumerator interface to iterate through the list of config objects.
        /// </summary>
        public IEnumerator<CurrentData> GetEnumerator2() {
            // The list's enumerator throws if the collection changes during enumeration.
            return m_listItems.GetEnumerator();
        }


        /// <summary>
        /// Returns an IEnumerator interface to iterate through the list of config objects.
        /// </summary>
        IEnumerator IEnumerable.GetEnumerator() {
            return GetEnumerator1();
        }


        /// <summary>
        /// Returns an IEnumerator interface to iterate through the list of config objects.
        /// </summary>
        public IEnumerator GetEnumerator1() {
            return GetEnumerator2();
        }

    }
}
