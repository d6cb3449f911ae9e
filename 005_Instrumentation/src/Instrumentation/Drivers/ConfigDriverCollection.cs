/*
 * Keeps driver configurations in a Hashtable keyed by each config's DriverID, so the collection
 * holds at most one config per ID. Add, Remove and Clear change the table and raise AddedItem,
 * RemovedItem or ClearingItems so that listeners can follow the changes. Reads go through Item,
 * Contains and Count, and the ICollection members pass straight through to the table.
 */
using System;
using System.Collections;
using DortaTra.DataStructures.Instrumentation.Drivers;

namespace Instrumentation.Drivers
{
    public class ConfigDriverCollection : ICollection
    {
        // Member Variables
        // --------------------------------------------------------------------
        Hashtable m_colConfigs = new Hashtable(32);
        // --------------------------------------------------------------------


        // Events
        // --------------------------------------------------------------------
        public event EventHandler<EventArgsConfigDriver> AddedItem;
        /// <summary>
        /// Raised after the entry has left the table, with the removed config as its argument.
        /// </summary>
        public event EventHandler<EventArgsConfigDriver> RemovedItem;
        /// <summary>
        /// Raised once before the table is emptied; no RemovedItem is raised for the individual
        /// entries.
        /// </summary>
        public event EventHandler<EventArgs> ClearingItems;
        // --------------------------------------------------------------------


        // Constructors
        // --------------------------------------------------------------------
        public ConfigDriverCollection()
        {
        }

        /// <summary>
        /// Returns false on a null config or an ID already present, so a second config with the
        /// same DriverID is rejected rather than replacing the first.
        /// </summary>
        public bool Add(ConfigDriver cfgDriver)
        {
            if (m_colConfigs == null || cfgDriver == null)
                return false;

            // Hashtable.Add throws on a duplicate key, so this check turns a duplicate into a
            // false return instead of an exception.
            if (Contains(cfgDriver.DriverID))
                return false;

            m_colConfigs.Add(cfgDriver.DriverID, cfgDriver);

            if (AddedItem != null)
                AddedItem(this, new EventArgsConfigDriver(cfgDriver));

            return true;
        }

        /// <summary>
        /// The Hashtable indexer yields null for a missing key, which is how an unknown ID leads to
        /// the false return below.
        /// </summary>
        public bool Remove(int iDriverID)
        {
            // Get a reference to the item to be removed.
            ConfigDriver cfgDriver = m_colConfigs[iDriverID] as ConfigDriver;

            // The item wasn't found.  We're done.
            if (cfgDriver == null)
                return false;
            
            // Remove the item from the collection.
            m_colConfigs.Remove(iDriverID);

            // The event runs only after removal, so handlers see the collection without the item.
            if (RemovedItem != null)
                RemovedItem(this, new EventArgsConfigDriver(cfgDriver));

            return true;
        }

        public void Clear()
        {
            // The clear operation will fail if the collection is null or empty.

            if (m_colConfigs == null)
                return;

            // An empty collection returns here without raising ClearingItems.
            if (m_colConfigs.Count <= 0)
                return;

            // Handlers run while the entries are still in the table, so they can still enumerate
            // what is about to be cleared.
            if (ClearingItems != null)
                ClearingItems(this, EventArgs.Empty);

            // Clear the collection.
            m_colConfigs.Clear();
        }

        /// <summary>
        /// Returns null when no config has this ID, because the Hashtable indexer yields null for
        /// an absent key.
        /// </summary>
        public ConfigDriver Item(int iDriverID)
        {
            if (m_colConfigs == null)
                return null;

            return (ConfigDriver) m_colConfigs[iDriverID];
        }

        public int Count
        {
            get 
            {
                if (m_colConfigs == null)
                    return 0;

                return m_colConfigs.Count;
            }
        }

        public bool Contains(int iDriverID)
        {
            if (m_colConfigs == null)
                return false;

            return m_colConfigs.Contains(iDriverID);
        }

        /// <summary>
        /// Enumerates the ConfigDriver values, not key/value entries, like CopyTo below.
        /// </summary>
        public IEnumerator GetEnumerator()
        {
            if (m_colConfigs == null)
                return null;
            
            // Hashtable gives no ordering guarantee, so enumeration order is not insertion order
            // or ID order.
            return m_colConfigs.Values.GetEnumerator();
        }

        public void CopyTo(Array array, int iArrayIndex)
        {
            if (m_colConfigs == null)
                return;

            // Copies the ConfigDriver values, not DictionaryEntry items.
            m_colConfigs.Values.CopyTo(array, iArrayIndex);
        }

        public bool IsSynchronized
        {
            get
            {
                if (m_colConfigs == null)
                    return false;

                return m_colConfigs.IsSynchronized;
            }
        }

        public object SyncRoot
        {
            get
            {
                if (m_colConfigs == null)
                    return null;

                return m_colConfigs.SyncRoot;
            }
        }
    }
}
