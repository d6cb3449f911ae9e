/*
 * Keeps an ordered list of ConfigDataSetListItem objects without duplicates in an ArrayList and
 * tells listeners when it changes. Add, Remove and RemoveAt raise AddedItem or RemovedItem after
 * the list has changed. Clear raises Clearing before the items are dropped. Contains and IndexOf
 * rely on the items' equality, while GetByDataSetID scans through the enumerator for a matching
 * DataSetID. Sort reorders the list in place by DataOrder.
 */
using System;
using System.Collections;

namespace DortaTra.Database.DataSets
{
    public class ConfigDataSetListItemCollection : ICollection
    {
        // Variables
        private ArrayList m_colConfigs = new ArrayList();


        // EventHandlers
        private EventHandler<EventArgsDataSetListItem> AddedItemEvent;
        private EventHandler<EventArgsDataSetListItem> RemovedItemEvent;
        private EventHandler<EventArgs> ClearingEvent;
        public event EventHandler<EventArgsDataSetListItem> AddedItem
        {
            add { AddedItemEvent += value; }
            remove { AddedItemEvent -= value; }
        }
        public event EventHandler<EventArgsDataSetListItem> RemovedItem
        {
            add { RemovedItemEvent += value; }
            remove { RemovedItemEvent -= value; }
        }
        public event EventHandler<EventArgs> Clearing
        {
            add { ClearingEvent += value; }
            remove { ClearingEvent -= value; }
        }


        //*******************************************************************
        // Constructor: ConfigDataSetListItemCollection()
        //*******************************************************************
        public ConfigDataSetListItemCollection() { }


        //*******************************************************************
        // Constructor: ConfigDataSetListItemCollection()
        //*******************************************************************
        public ConfigDataSetListItemCollection(ArrayList colConfigs)
        {
            // The given ArrayList is kept by reference, not copied, so later changes the caller
            // makes to it show up here without any event. A null argument leaves the empty list in
            // place.
            if (colConfigs != null)
            {
                m_colConfigs = colConfigs;
            }
        }


        //*******************************************************************
        // Add()
        //*******************************************************************
        public bool Add(ConfigDataSetListItem cfgDataSetListItem)
        {
            // Null items are refused, so nothing added through Add is ever null.
            if (m_colConfigs == null || cfgDataSetListItem == null) { return false; }
            // Duplicates are judged by ArrayList.Contains, which uses the items' Equals. A second
            // equal item returns false and raises no event.
            if (Contains(cfgDataSetListItem) == true) { return false; }

            m_colConfigs.Add(cfgDataSetListItem);

            // The event fires only after the item is in the list, so handlers already see it in
            // Count and the indexer.
            if (AddedItemEvent != null) { AddedItemEvent(this, new EventArgsDataSetListItem(cfgDataSetListItem)); }

            return true;
        }


        //*******************************************************************
        // Remove()
        //*******************************************************************
        public bool Remove(ConfigDataSetListItem cfg)
        {
            if (m_colConfigs == null || cfg == null) { return false; }
            // Removing an item that is not present returns false and raises no event.
            if (m_colConfigs.Contains(cfg) == false) { return false; }

            // ArrayList.Remove drops only the first equal entry. While every item came through
            // Add, there is at most one such entry.
            m_colConfigs.Remove(cfg);

            if (RemovedItemEvent != null) { RemovedItemEvent(this, new EventArgsDataSetListItem(cfg)); }

            return true;
        }


        //*******************************************************************
        // RemoveAt()
        //*******************************************************************
        public bool RemoveAt(Int32 iIndex)
        {
            ConfigDataSetListItem cfg = null;

            if (m_colConfigs == null) { return false; }
            // An index outside 0..Count-1 returns false instead of throwing. For example, with
            // three items RemoveAt(3) returns false and the list is untouched.
            if (iIndex < 0 || iIndex >= m_colConfigs.Count) { return false; }

            // The item is read before removal so the RemovedItem handlers can be told which one
            // went.
            cfg = (ConfigDataSetListItem)m_colConfigs[iIndex];
            m_colConfigs.RemoveAt(iIndex);

            if (RemovedItemEvent != null) { RemovedItemEvent(this, new EventArgsDataSetListItem(cfg)); }

            return true;
        }


        //*******************************************************************
        // Clear()
        //*******************************************************************
        public void Clear()
        {
            if (m_colConfigs == null) { return; }

            // Clearing fires while the items are still present, so handlers can still walk them.
            // No RemovedItem event is raised for the individual items.
            if (ClearingEvent != null) { ClearingEvent(this, EventArgs.Empty); }
            m_colConfigs.Clear();
        }


        //*******************************************************************
        // this
        //*******************************************************************
        public ConfigDataSetListItem this[Int32 iIndex]
        {
            get
            {
                if (m_colConfigs == null) { return null; }
                // Unlike RemoveAt, the index is not checked here, so a bad index makes ArrayList
                // throw ArgumentOutOfRangeException.
                return (ConfigDataSetListItem)m_colConfigs[iIndex];
            }
        }


        //*******************************************************************
        // GetByDataSetID()
        //*******************************************************************
        public ConfigDataSetListItem GetByDataSetID(Int32 iDataSetID)
        {
            ConfigDataSetListItem cfg = null;

            if (m_colConfigs != null)
            {
                // Walks the list in its current order and returns the first item whose DataSetID
                // matches, so with repeated IDs the earlier one wins. Null entries are skipped,
                // and no match gives null.
                foreach (Object obj in this)
                {
                    cfg = (ConfigDataSetListItem)obj;
                    if (cfg != null) { if (iDataSetID == cfg.DataSetID) { return cfg; } }
                }
            }

            return null;
        }


        //*******************************************************************
        // Count
        //*******************************************************************
        public Int32 Count
        {
            get
            {
                if (m_colConfigs == null) { return 0; }

                return m_colConfigs.Count;
            }
        }


        //*******************************************************************
        // Contains()
        //*******************************************************************
        public bool Contains(ConfigDataSetListItem cfg)
        {
            if (m_colConfigs == null || cfg == null) { return false; }

            return m_colConfigs.Contains(cfg);
        }


        //*******************************************************************
        // IndexOf()
        //*******************************************************************
        public Int32 IndexOf(ConfigDataSetListItem cfg)
        {
            if (m_colConfigs == null || cfg == null) { return -1; }

            return m_colConfigs.IndexOf(cfg);
        }


        //*******************************************************************
        // GetEnumerator()
        //*******************************************************************
        public IEnumerator GetEnumerator()
        {
            if (m_colConfigs == null) { return null; }

            return m_colConfigs.GetEnumerator();
        }


        //*******************************************************************
        // CopyTo()
        //*******************************************************************
        public void CopyTo(Array array, Int32 iArrayIndex)
        {
            if (m_colConfigs == null) { return; }

            // Copies the items in list order into array, starting at iArrayIndex. ArrayList.CopyTo
            // throws as usual for a null or too small array.
            m_colConfigs.CopyTo(array, iArrayIndex);
        }


        #region ICollection implementation
        //*******************************************************************
        // IsSynchronized
        //*******************************************************************
        public bool IsSynchronized
        {
            get
            {
                if (m_colConfigs == null) { return false; }
                return m_colConfigs.IsSynchronized;
            }
        }

        //*******************************************************************
        // SyncRoot
        //*******************************************************************
        public Object SyncRoot
        {
            get
            {
                if (m_colConfigs == null) { return null; }
                return m_colConfigs.SyncRoot;
            }
        }
        #endregion


        //*******************************************************************
        // Sort()
        //*******************************************************************
        public void Sort()
        {
            if (m_colConfigs == null) { return; }

            // Sorts in place and raises no events. ArrayList.Sort is not stable, so items with
            // equal DataOrder may change their relative places.
            m_colConfigs.Sort(new SortByDataOrder());
        }


        /// <summary>
        /// Orders items ascending by DataOrder, with null entries first. For DataOrder values 5,
        /// null, 2 the sorted list becomes null, 2, 5.
        /// </summary>
        class SortByDataOrder : IComparer
        {
            public Int32 Compare(Object x, Object y)
            {
                ConfigDataSetListItem cfg1 = null;
                ConfigDataSetListItem cfg2 = null;

                if (x == null && y == null) { return 0; }
                if (y == null) { return 1; }
                if (x == null) { return -1; }

                cfg1 = (ConfigDataSetListItem)x;
                cfg2 = (ConfigDataSetListItem)y;
                // Equal DataOrder values compare as 0, leaving their order to the sort.
                if (cfg1.DataOrder < cfg2.DataOrder) { return -1; }
                else if (cfg1.DataOrder > cfg2.DataOrder) { return 1; }
                else { return 0; }
            }
        }
    }
}
