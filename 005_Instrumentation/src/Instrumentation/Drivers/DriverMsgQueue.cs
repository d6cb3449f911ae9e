/*
 * Holds DriverMsg objects in an ArrayList in first-in, first-out order and reports every change
 * through events. Push appends at the back and Pop takes from the front, while Insert and RemoveAt
 * work at any position. Each add or remove raises AddedItem or RemovedItem only after the list has
 * changed, so a handler that reads the queue sees the new contents. Lookups return null or -1 for
 * missing or out-of-range entries instead of throwing, and the ICollection members forward to the
 * inner list.
 */
using System;
using System.Collections;

using Logging;


using DortaTra.DataStructures.Instrumentation.Drivers;



namespace Instrumentation.Drivers
{
    public class DriverMsgQueue : ICollection
    {
        /// <summary>
        /// Raised by both Push and Insert with the added message, once it is already in the list.
        /// </summary>
        public event EventHandler<EventArgsDriverMsg> AddedItem;
        public event EventHandler<EventArgsDriverMsg> RemovedItem;
        public event EventHandler<EventArgs> ClearingItems;
        public event EventHandler<EventArgs> ClearedItems;

        /// <summary>
        /// Only Push and Insert add to this list, and both refuse null, so it never holds null
        /// entries.
        /// </summary>
        private ArrayList m_colItems = new ArrayList();

        public DriverMsgQueue()
        {
        }

        public bool Push(DriverMsg msg)
        {
            // A null message is refused and reported with false; nothing is added and no event
            // fires.
            if (m_colItems == null || msg == null)
            {
                return false;
            }

            m_colItems.Add(msg);
            if (AddedItem != null)
            {
                AddedItem(this, new EventArgsDriverMsg(msg));
            }

            return true;
        }

        public DriverMsg Pop()
        {
            if (m_colItems == null)
            {
                return null;
            }

            if (m_colItems.Count <= 0)
            {
                return null;
            }

            // Index 0 is the oldest entry because Push appends at the end, which gives first-in,
            // first-out order; removing it shifts every remaining element down one place.
            DriverMsg msg = (DriverMsg)(m_colItems[0]);
            m_colItems.RemoveAt(0);
            if (RemovedItem != null)
            {
                RemovedItem(this, new EventArgsDriverMsg(msg));
            }

            return msg;
        }

        public bool Insert(DriverMsg msg, int iIndex)
        {
            if (m_colItems == null || msg == null)
            {
                return false;
            }


            // Out-of-range positions are clamped rather than rejected: with 3 items an index of 10
            // becomes 3 and appends, while -2 becomes 0 and makes this message the next one Pop
            // returns.
            if (iIndex > m_colItems.Count)
            {
                iIndex = m_colItems.Count;
            }
            else if (iIndex < 0)
            {
                iIndex = 0;
            }

            m_colItems.Insert(iIndex, msg);
            if (AddedItem != null)
            {
                AddedItem(this, new EventArgsDriverMsg(msg));
            }

            return true;
        }

        public bool RemoveAt(int iIndex)
        {
            if (m_colItems == null)
            {
                return false;
            }

            // GetItemByIndex does the range check and fetches the message before it is removed, so
            // RemovedItem can carry it; an out-of-range index returns false and raises no event.
            DriverMsg msg = GetItemByIndex(iIndex);
            if (msg == null)
            {
                return false;
            }

            m_colItems.RemoveAt(iIndex);
            if (RemovedItem != null)
            {
                RemovedItem(this, new EventArgsDriverMsg(msg));
            }

            return true;
        }

        public void Clear()
        {
            if (m_colItems == null)
            {
                return;
            }

            // ClearingItems fires while the items are still present and ClearedItems fires after
            // they are gone, so handlers can inspect the contents before they are dropped; no
            // RemovedItem events are raised for cleared messages.
            if (ClearingItems != null)
            {
                ClearingItems(this, EventArgs.Empty);
            }
            m_colItems.Clear();
            if (ClearedItems != null)
            {
                ClearedItems(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Peeks at the message Pop would return next without removing it; null when the queue is
        /// empty.
        /// </summary>
        public DriverMsg Top
        {
            get
            {
                return GetItemByIndex(0);
            }
        }

        /// <summary>
        /// Returns null for a negative index or one at or past Count, instead of the exception
        /// ArrayList would throw.
        /// </summary>
        public DriverMsg GetItemByIndex(int iIndex)
        {
            if (m_colItems == null)
            {
                return null;
            }

            if (iIndex < 0)
            {
                return null;
            }
            else if (iIndex >= m_colItems.Count)
            {
                return null;
            }

            return (DriverMsg)(m_colItems[iIndex]);
        }

        public int Count
        {
            get
            {
                if (m_colItems == null)
                {
                    return 0;
                }

                return m_colItems.Count;
            }
        }

        public bool Contains(DriverMsg msg)
        {
            if (m_colItems == null)
            {
                return false;
            }

            // ArrayList searches from the front using Equals.
            return m_colItems.Contains(msg);
        }

        public int IndexOf(DriverMsg msg)
        {
            if (m_colItems == null)
            {
                return (-1);
            }

            return m_colItems.IndexOf(msg);
        }

        public System.Collections.IEnumerator GetEnumerator()
        {
            if (m_colItems == null)
            {
                return null;
            }

            return m_colItems.GetEnumerator();
        }

        public void CopyTo(Array array, int iArrayIndex)
        {
            if (m_colItems == null)
            {
                return;
            }

            m_colItems.CopyTo(array, iArrayIndex);
        }

        public bool IsSynchronized
        {
            get
            {
                if (m_colItems == null)
                {
                    return false;
                }

                return m_colItems.IsSynchronized;
            }
        }

        public object SyncRoot
        {
            get
            {
                if (m_colItems == null)
                {
                    return null;
                }

                return m_colItems.SyncRoot;
            }
        }
    }
}
