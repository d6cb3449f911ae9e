/*
 * Holds driver configurations in a hashtable keyed by DriverID, refusing duplicates, and raises
 * events when items are added, removed or about to be cleared. Handlers run synchronously on the
 * calling thread. They fire after an add or remove, and before the entries are cleared, so
 * ClearingItems handlers can still read the contents.
 */
using System;
using System.Collections;

using DortaTra.Core;

using DortaTra.DataStructures.Instrumentation.Drivers;

namespace DortaTra.Database.Instrumentation.Drivers
{
  public class ConfigDriverCollection : ICollection
  {
    //--------------------------------------------------
    // Private Class Variables
    //--------------------------------------------------
    private EventHandler<EventArgsConfigDriver> AddedItemEvent;
    private EventHandler<EventArgs> ClearingItemsEvent;
    private EventHandler<EventArgsConfigDriver> RemovedItemEvent;
    /// <summary>
    /// Keys are boxed int DriverIDs. Looking up a missing ID gives null rather than throwing.
    /// </summary>
    private Hashtable m_colConfigs = new Hashtable(32);


    //--------------------------------------------------
    // Public and Protected Functions.
    //--------------------------------------------------

    #region Properties

    public int Count
    {
      get
      {
        if (m_colConfigs == null)
          return 0;

        return m_colConfigs.Count;
      }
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

    #endregion

    #region Event Handler Definitions...

    #region Event: AddedItem

    // Declare a type-safe event to which clients can subscribe
    public event EventHandler<EventArgsConfigDriver> AddedItem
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

    #endregion

    #region Event: ClearingItems

    // Declare a type-safe event to which clients can subscribe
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

    #endregion

    #region Event: RemovedItem

    // Declare a type-safe event to which clients can subscribe
    public event EventHandler<EventArgsConfigDriver> RemovedItem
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

    #endregion

    #endregion


    #region Member Function Definitions...

    /// <summary>
    /// Returns false for null or when the DriverID is already present, keeping the stored entry.
    /// AddedItem fires only after a successful insert.
    /// </summary>
    public bool Add(ConfigDriver cfgDriver)
    {
      if ((m_colConfigs == null) || (cfgDriver == null))
        return false;

      if (Contains(cfgDriver.DriverID))
        return false;

      m_colConfigs.Add(cfgDriver.DriverID, cfgDriver);

      if (AddedItemEvent != null)

        AddedItemEvent(this, new EventArgsConfigDriver(cfgDriver));

      return true;
    }

    public void Clear()
    {
      if (m_colConfigs == null)
        return;

      // An empty collection returns early, so ClearingItems is not raised for it.
      if (m_colConfigs.Count <= 0)
        return;

      if (ClearingItemsEvent != null)
        ClearingItemsEvent(this, EventArgs.Empty);

      m_colConfigs.Clear();
    }

    public bool Contains(int iDriverID)
    {
      if (m_colConfigs == null)
        return false;

      return m_colConfigs.Contains(iDriverID);
    }

    /// <summary>
    /// Copies the ConfigDriver values, as the enumerator yields them.
    /// </summary>
    public void CopyTo(Array array, int iArrayIndex)
    {
      if (m_colConfigs == null)
        return;

      m_colConfigs.Values.CopyTo(array, iArrayIndex);
    }

    public ConfigDriver this[int iDriverID]
    {
      get
      {
        if (m_colConfigs == null)
          return null;

        return (ConfigDriver)m_colConfigs[iDriverID];
      }
    }

    /// <summary>
    /// Yields ConfigDriver values in hashtable order, which is not insertion order.
    /// </summary>
    public IEnumerator GetEnumerator()
    {
      if (m_colConfigs == null)
        return null;

      return m_colConfigs.Values.GetEnumerator();
    }

    /// <summary>
    /// Looks the entry up first so the removed ConfigDriver can be passed to RemovedItem. An
    /// unknown ID returns false and raises no event.
    /// </summary>
    public bool Remove(int iDriverID)
    {
      ConfigDriver cfgDriver = null;

      cfgDriver = this[iDriverID];
      if (cfgDriver == null)
        return false;

      m_colConfigs.Remove(iDriverID);

      if (RemovedItemEvent != null)
        RemovedItemEvent(this, new EventArgsConfigDriver(cfgDriver));

      return true;
    }

    #endregion
  }
}
