namespace DortaTra.Database.DataSets {
    using System;
    using System.Collections;

    /// <summary>
    /// Represents a collection of ConfigDataSetList objects - for display in the user interface.
    /// </summary>
    public class ConfigDataSetListCollection : ICollection {

        /// <summary>
        /// Hashtable that stores a collection of ConfigDataSetList objects.
        /// </summary>
        private Hashtable m_hashConfigs=new Hashtable(32);


        /// <summary>
        /// Event that is fired when a new ConfigDataSetList object is added to the ConfigDataSetListCollection.
        /// </summary>
        public event EventHandler<EventArgsDataSetList> AddedItem;


        /// <summary>
        /// Event that is fired when a ConfigDataSetList object is removed from the ConfigDataSetListCollection.
        /// </summary>
        public event EventHandler<EventArgsDataSetList> RemovedItem;


        /// <summary>
        /// Default constructor for ConfigDataSetListCollection.  Initializes a ConfigDataSetListCollection
        /// object with zero entries.
        /// </summary>
        public ConfigDataSetListCollection() {
            //
            // Constructor - no code here - initializes the ConfigDataSetListCollection object with zero entries...
            //
        }


        /// <summary>
        /// Hash-specific constructor for ConfigDataSetListCollection- Initializes a ConfigDataSetListCollection object
        /// with a Hashtable object that is populated with ConfigDataSetList objects.
        /// </summary>
        public ConfigDataSetListCollection(Hashtable hashConfigs) {
            ConfigDataSetList config=null;
            DictionaryEntry entry=new DictionaryEntry();

            if (hashConfigs!=null) {
                foreach (DictionaryEntry e in hashConfigs) {
                    entry=e;
                    config=(ConfigDataSetList) entry.Value;
                    if (config!=null) {
                        // Entries are re-keyed by each list's own ListID, and the source key is
                        // ignored. Two lists with the same ListID make Hashtable.Add throw.
                        m_hashConfigs.Add(config.ListID,config);
                    }
                }
            }
        }


        /// <summary>
        /// Method that adds a ConfigDataSetList object to the ConfigDataSetListCollection.  Returns true on success.
        /// </summary>
        public bool Add(ConfigDataSetList cfgDataSetList) {

            if (m_hashConfigs==null || cfgDataSetList==null) {
                return false;
            }
            // -1 marks a list that has no ID, and such a list is refused.
            if (-1==cfgDataSetList.ListID) {
                return false;
            }
            // A duplicate ID is refused, which keeps Hashtable.Add from throwing.
            if (Contains(cfgDataSetList.ListID)) {
                return false;
            }

            m_hashConfigs.Add(cfgDataSetList.ListID,cfgDataSetList);
            // The event fires only after the list has been stored, so handlers see it in the
            // collection.
            if (AddedItem!=null) {
                AddedItem(this,new EventArgsDataSetList(cfgDataSetList));
            }
            return true;
        }


        /// <summary>
        /// Method that removes a ConfigDataSetList object from the ConfigDataSetListCollection.  Returns true
        /// on success.
        /// </summary>
        public bool Remove(int iDataSetListID) {
            ConfigDataSetList config=null;

            config=this[iDataSetListID];
            if (config==null) {
                return false;
            }

            // The list is removed before the event, and the removed object is passed to handlers.
            m_hashConfigs.Remove(iDataSetListID);
            if (RemovedItem!=null) {
                RemovedItem(this,new EventArgsDataSetList(config));
            }

            return true;
        }


        /// <summary>
        /// Indexing method to return a ConfigDataSetList object from the ConfigDataSetListCollection based
        /// on a DataSetID.
        /// </summary>
        public ConfigDataSetList this[int iDataSetListID] {
            get {
                if (m_hashConfigs==null) {
                    return null;
                }
                // A missing ID gives null; Hashtable's indexer does not throw.
                return (ConfigDataSetList) m_hashConfigs[iDataSetListID];
            }
        }


        /// <summary>
        /// Property that returns the Count of ConfigDataSetList objects in the current ConfigDataSetListCollection object.
        /// </summary>
        public int Count {
            get {
                if (m_hashConfigs==null) {
                    return 0;
                }
                return m_hashConfigs.Count;
            }
        }


        /// <summary>
        /// Method that returns true if the ConfigDataSetListCollection contains a ConfigDataSetList object with the
        /// specified DataSetListID. 
        /// </summary>
        public bool Contains(int iDataSetListID) {
            if (m_hashConfigs==null) {
                return false;
            }
            return m_hashConfigs.Contains(iDataSetListID);
        }

        /// <summary>
        /// Returns an IEnumerator interface to iterate through the list of config objects.
        /// </summary>
        public IEnumerator GetEnumerator() {
            if (m_hashConfigs==null) {
                // Returns null instead of an empty enumerator, so a foreach over it would throw.
                return null;
            }
            return m_hashConfigs.Values.GetEnumerator();
        }

        /// <summary>
        /// Copies the ConfigDataSetListCollection object to an Array type variable.
        /// </summary>
        public void CopyTo(Array array,int iArrayIndex) {
            if (m_hashConfigs==null) {
                return;
            }
            // This copies the ConfigDataSetList objects, matching what enumeration yields.
            m_hashConfigs.Values.CopyTo(array,iArrayIndex);
        }


        /// <summary>
        /// Property that returns true if the ConfigDataSetListCollection is thread-safe.
        /// </summary>
        public bool IsSynchronized {
            get {
                if (m_hashConfigs==null) {
                    return false;
                }
                return m_hashConfigs.IsSynchronized;
            }
        }


        /// <summary>
        /// Returns the synchronization root associated with the ConfigDataSetListCollection.
        /// </summary>
        public object SyncRoot {
            get {
                if (m_hashConfigs==null) {
                    return null;
                }
                return m_hashConfigs.SyncRoot;
            }
        }
    }
}
