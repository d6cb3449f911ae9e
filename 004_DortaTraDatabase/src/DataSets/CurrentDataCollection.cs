/*
 * Keeps CurrentData objects in the list and in the ID and key lookups held by
 * BaseCurrentDataCollection, and keeps those three stores in step on every add, remove and clear.
 * Add turns away nulls, items without a configuration, items already present and items whose
 * DataSetID or DataSetKey is already used. It raises AddingItem before the final checks and
 * AddedItem only on success. Remove raises RemovingItem first and then drops the item from all
 * three stores, and the ID and key variants both end in Remove.
 */
using System;
using DortaTra.DataStructures.DataSets;

namespace DortaTra.Database.DataSets
{
    public class CurrentDataCollection : BaseCurrentDataCollection
    {
        // EventHandlers
        private EventHandler<EventArgsCurrentData> AddedItemEvent;
        private EventHandler<EventArgsCurrentData> AddingItemEvent;
        private EventHandler<EventArgs> ClearingEvent;
        private EventHandler<EventArgsCurrentData> RemovingItemEvent;

        public event EventHandler<EventArgsCurrentData> AddedItem
        {
            add { AddedItemEvent += value; }
            remove { AddedItemEvent -= value; }
        }
        public event EventHandler<EventArgsCurrentData> AddingItem
        {
            add { AddingItemEvent += value; }
            remove { AddingItemEvent -= value; }
        }
        public event EventHandler<EventArgs> Clearing
        {
            add { ClearingEvent += value; }
            remove { ClearingEvent -= value; }
        }
        public event EventHandler<EventArgsCurrentData> RemovingItem
        {
            add { RemovingItemEvent += value; }
            remove { RemovingItemEvent -= value; }
        }


        //*******************************************************************
        // Constructor: CurrentDataCollection()
        //*******************************************************************
        public CurrentDataCollection() { }


        //*******************************************************************
        // Add()
        //*******************************************************************
        public bool Add(CurrentData data)
        {
            EventArgsCurrentData args = null;


            if (data == null) { return false; }
            if (data.Config == null) { return false; }
            // Contains is checked before any event, so an item already present raises nothing.
            if (Contains(data) == true) { return false; }

            // Throw event
            args = new EventArgsCurrentData(data);
            // AddingItem gets the same args object that AddedItem later receives. It fires even
            // when the checks below then reject the item.
            if (AddingItemEvent != null) { AddingItemEvent(this, args); }
            // A DataSetID of -1 after the event is refused.
            if (data.Config.DataSetID == -1) { return false;  }
            // The identifier is checked again after the event, because a handler may have given it
            // one that is already used. A key already held under another identifier is refused too.
            if (ContainsDataSetID(data.Config.DataSetID) == true) { return false; }
            if (ContainsDataSetKey(data.Config.DataSetKey) == true) { return false; }

            // Add
            m_listItems.Add(data);
            // The item enters all three stores together, keyed by the ID and key checked just
            // above. Remove undoes this using the item's ID and key, so those must still match
            // when the item is removed.
            m_dictionaryItemsByID.Add(data.Config.DataSetID, data);
            m_dictionaryItemsByKey.Add(data.Config.DataSetKey, data);

            // Throw event
            if (AddedItemEvent != null) { AddedItemEvent(this, args); }


            return true;
        }


        //*******************************************************************
        // AddRange()
        //*******************************************************************
        public void AddRange(CurrentDataCollection colData)
        {
            CurrentData data = null;


            if (colData == null) { return; }
            // Each item goes through Add, so events and rejections apply one by one, and rejected
            // items are skipped without notice.
            foreach (CurrentData data2 in colData)
            {
                data = data2;
                Add(data);
            }
        }


        //*******************************************************************
        // Clear()
        //*******************************************************************
        public void Clear()
        {
            // Throw Event
            if (ClearingEvent != null) { ClearingEvent(this, EventArgs.Empty); }
            

            // Clear all items
            m_listItems.Clear();
            // Clearing fires before anything is dropped, and no RemovingItem event is raised for
            // individual items.
            m_dictionaryItemsByID.Clear();
            m_dictionaryItemsByKey.Clear();
        }


        //*******************************************************************
        // Remove()
        //*******************************************************************
        public bool Remove(CurrentData data)
        {
            int iIndex = 0;


            // Check for valid location
            if (data == null) { return false; }
            if (data.Config == null) { return false; }
            // IndexOf finds the position by equality, which for CurrentData means an equal
            // configuration. The stored instance at that position is then used for the event and
            // the lookups, even if the caller passed a different but equal object.
            iIndex = m_listItems.IndexOf(data);
            if (iIndex < 0) { return false; }
            data = m_listItems[iIndex];
            if (data == null) { return false; }


            // Throw event
            if (RemovingItemEvent != null)
            { RemovingItemEvent(this, new EventArgsCurrentData(data)); }


            // Remove the item
            m_listItems.RemoveAt(iIndex);
            // Entries leave the lookups by the stored item's current ID and key.
            m_dictionaryItemsByID.Remove(data.Config.DataSetID);
            m_dictionaryItemsByKey.Remove(data.Config.DataSetKey);

            return true;
        }


        //*******************************************************************
        // RemoveByDataSetID()
        //*******************************************************************
        public bool RemoveByDataSetID(Int32 iDataSetID)
        {
            // The indexer lookup by ID is handed to Remove, which returns false if it yields null.
            return Remove(this[iDataSetID]);
        }


        //*******************************************************************
        // RemoveByDataSetKey()
        //*******************************************************************
        public bool RemoveByDataSetKey(DataSetKey key)
        {
            // The indexer lookup by key is handed to Remove, which returns false if it yields
            // null.
            return Remove(this[key]);
        }
    }
}
