/*
 * Holds live connection objects keyed by the ConnectionID of their Config. Add rejects null
 * connections, connections without a config, and IDs already present. A successful Add or Remove
 * raises AddedItem or RemovedItem after the table changes. Clear raises ClearingItems while the
 * items are still there and then empties the table without per-item RemovedItem events, so
 * listeners must handle both. Enumeration and CopyTo yield the IoConn values, not key pairs.
 */
using System;
using System.Collections;
using DortaTra.DataStructures.Instrumentation.IO;

namespace DortaTra.Database.Instrumentation.IO
{
    public class IoConnCollection : ICollection
    {
        private EventHandler<EventArgsIoConn>   AddedItemEvent;
        private EventHandler<EventArgsIoConn>   RemovedItemEvent;
        private EventHandler<EventArgs>         ClearingItemsEvent;

        #region Public

        public event EventHandler<EventArgsIoConn> AddedItem
        {
            add 
            {
                AddedItemEvent += value;
            }
            remove
            {
                AddedItemEvent -= value;
            }
        }

        public event EventHandler<EventArgsIoConn> RemovedItem
        {
            add 
            {
                RemovedItemEvent += value;
            }
            remove
            {
                RemovedItemEvent -= value;
            }
        }

        public event EventHandler<EventArgs> ClearingItems
        {
            add 
            {
                ClearingItemsEvent += value;
            }
            remove
            {
                ClearingItemsEvent -= value;
            }
        }

        public bool Add(IoConn conn)
        {
            if (m_colItems == null || conn == null)
                return false;
            if (conn.Config == null)
                return false;
            // The key is read once here; if the config's ID changes later, the entry stays under
            // the old key.
            if (Contains(conn.Config.ConnectionID))
                return false;

            m_colItems.Add(conn.Config.ConnectionID, conn);

            if (AddedItemEvent != null)
                AddedItemEvent(this, new EventArgsIoConn(conn));

            return true;
        }

        /// <summary>
        /// Looks the connection up first so RemovedItem can carry it; an unknown ID returns false
        /// and raises nothing.
        /// </summary>
        public bool Remove(int iConnID)
        {
            IoConn conn = null;

            conn = this[iConnID];
            if (conn == null)
                return false;

            m_colItems.Remove(iConnID);

            if (RemovedItemEvent != null)
                RemovedItemEvent(this, new EventArgsIoConn(conn));

            return true;
        }

        /// <summary>
        /// On an empty table nothing is raised.
        /// </summary>
        public void Clear()
        {
            if (m_colItems == null)
                return;
            if (0 >= m_colItems.Count)
                return;

            if (ClearingItemsEvent != null)
                ClearingItemsEvent(this, EventArgs.Empty);

            m_colItems.Clear();
        }

        /// <summary>
        /// An absent ID gives null rather than throwing, as Hashtable does for missing keys.
        /// </summary>
        public IoConn this[int iConnID]
        {
            get 
            {
                if (m_colItems == null)
                    return null;

                return (IoConn)m_colItems[iConnID];
            }
        }

        #endregion Public


        #region ICollection

        public int Count
        {
            get
            {
                if (m_colItems == null)
                    return 0;

                return m_colItems.Count;
            }
        }

        /// <summary>
        /// Tests the key, that is the connection ID, not a connection object.
        /// </summary>
        public bool Contains(int iConnID)
        {
            if (m_colItems == null)
                return false;

            return m_colItems.Contains(iConnID);
        }

        /// <summary>
        /// Yields IoConn values. CopyTo likewise writes IoConn values.
        /// </summary>
        public IEnumerator GetEnumerator()
        {
            if (m_colItems == null)
                return null;

            return m_colItems.Values.GetEnumerator();
        }

        public void CopyTo(Array array, int iArrayIndex)
        {
            if (m_colItems == null)
                return;

            m_colItems.Values.CopyTo(array, iArrayIndex);
        }

        public bool IsSynchronized
        {
            get
            {
                if (m_colItems == null)
                    return false;

                return m_colItems.IsSynchronized;
            }
        }

        public object SyncRoot
        {
            get
            {
                if (m_colItems == null)
                    return null;

                return m_colItems.SyncRoot;
            }
        }

        #endregion ICollection


        #region Private

        /// <summary>
        /// Created at construction and never reassigned in this class, so the null guards in the
        /// members never trigger here.
        /// </summary>
        private Hashtable   m_colItems = new Hashtable(16);

        #endregion Private
    }
}
