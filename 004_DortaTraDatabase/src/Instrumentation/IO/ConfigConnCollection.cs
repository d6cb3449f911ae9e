/*
 * Abstract base for connection-config collections: configs sit in a Hashtable keyed by connection
 * ID, and the ICollection members expose only the stored values, so foreach and CopyTo both yield
 * config objects. Subclasses supply the typed Add, indexer and Remove and raise their own add and
 * remove events. Clear raises ClearingItems while the items are still present, then empties the
 * table without per-item remove events.
 */
using System;
using System.Collections;

namespace DortaTra.Database.Instrumentation.IO
{
    public abstract class ConfigConnCollection : ICollection
    {
        private EventHandler<EventArgs> ClearingItemsEvent;

        #region Public

        public abstract bool Remove(int iConnID);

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

        /// <summary>
        /// Does nothing on an empty collection, so ClearingItems fires only when something is about
        /// to be dropped, and handlers can still read the items.
        /// </summary>
        public void Clear()
        {
            if (m_colConfigs == null)
                return;

            if (0 >= m_colConfigs.Count)
                return;

            if (ClearingItemsEvent != null)
                ClearingItemsEvent(this, EventArgs.Empty);

            m_colConfigs.Clear();
        }

        #endregion Public


        #region ICollection

        public int Count
        {
            get
            {
                if (m_colConfigs == null)
                    return 0;

                return m_colConfigs.Count;
            }
        }

        /// <summary>
        /// Looks up by the connection ID key, not by config object.
        /// </summary>
        public bool Contains(int iConnID)
        {
            if (m_colConfigs == null)
                return false;

            return m_colConfigs.Contains(iConnID);
        }

        public IEnumerator GetEnumerator()
        {
            if (m_colConfigs == null)
                return null;

            return m_colConfigs.Values.GetEnumerator();
        }

        public void CopyTo(Array array, int iArrayIndex)
        {
            if (m_colConfigs == null)
                return;

            // Hashtable.CopyTo writes DictionaryEntry pairs, so copy the values only, matching
            // the enumerator.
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

        #endregion ICollection


        #region Protected

        /// <summary>
        /// Keyed by ConnectionID as read at the time of adding; created here, so the null checks
        /// above matter only if a subclass sets it to null.
        /// </summary>
        protected Hashtable m_colConfigs = new Hashtable(16);

        #endregion Protected
    }
}
