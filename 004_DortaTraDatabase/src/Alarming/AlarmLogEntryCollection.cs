using DortaTra.DataStructures.Alarming;
using System;
using System.Collections;
using System.Collections.Generic;

namespace DortaTra.Database.Alarming
{
    /// <summary>
    /// Alarm log entries in the order they were added, one per entry ID, with events for each
    /// change.
    /// </summary>
    public class AlarmLogEntryCollection : ICollection
    {
        #region Events
        private EventHandler<EventArgsAlarmLogEntry> AddedItemEvent;
        public event EventHandler<EventArgsAlarmLogEntry> AddedItem
        {
            add { AddedItemEvent += value; }
            remove { AddedItemEvent -= value; }
        }

        private EventHandler<EventArgsAlarmLogEntry> RemovedItemEvent;
        public event EventHandler<EventArgsAlarmLogEntry> RemovedItem
        {
            add { RemovedItemEvent += value; }
            remove { RemovedItemEvent -= value; }
        }

        /// <summary>
        /// Raised before the entries are cleared, while the collection still holds them.
        /// </summary>
        private EventHandler<EventArgs> ClearingItemsEvent;
        public event EventHandler<EventArgs> ClearingItems
        {
            add { ClearingItemsEvent += value; }
            remove { ClearingItemsEvent -= value; }
        }
        #endregion

        /// <summary>
        /// A null entry or one whose ID is already present is rejected with false and no event.
        /// </summary>
        public Boolean Add(AlarmLogEntry entry)
        {
            if (null == entry || Contains(entry.ID))
            {
                return false;
            }
            m_listItems.Add(entry);
            if (null != AddedItemEvent)
            {
                AddedItemEvent.Invoke(this, new EventArgsAlarmLogEntry(entry));
            }
            return true;
        }

        public Boolean Contains(Int32 iEntryID)
        {
            return (null != this[iEntryID]);
        }

        /// <summary>
        /// Returns false when no entry has the ID.
        /// </summary>
        public Boolean RemoveByEntryID(Int32 iEntryID)
        {
            AlarmLogEntry entry = this[iEntryID];
            if (null == entry)
            {
                return false;
            }
            m_listItems.Remove(entry);
            if (null != RemovedItemEvent)
            {
                RemovedItemEvent.Invoke(this, new EventArgsAlarmLogEntry(entry));
            }
            return true;
        }

        public void Clear()
        {
            if (null != ClearingItemsEvent)
            {
                ClearingItemsEvent.Invoke(this, EventArgs.Empty);
            }
            m_listItems.Clear();
        }

        /// <summary>
        /// The entry with the ID, or null.
        /// </summary>
        public AlarmLogEntry this[Int32 iEntryID]
        {
            get { return m_listItems.Find(entry => entry.ID == iEntryID); }
        }

        #region ICollection Members

        public void CopyTo(Array array, int index)
        {
            ((ICollection)m_listItems).CopyTo(array, index);
        }

        public int Count
        {
            get { return m_listItems.Count; }
        }

        public bool IsSynchronized
        {
            get { return false; }
        }

        public object SyncRoot
        {
            get { return ((ICollection)m_listItems).SyncRoot; }
        }

        public IEnumerator GetEnumerator()
        {
            return m_listItems.GetEnumerator();
        }

        #endregion

        private readonly List<AlarmLogEntry> m_listItems = new List<AlarmLogEntry>();
    }
}
