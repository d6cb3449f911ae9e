/*
 * Holds the current alarm status of data sets in a Hashtable keyed by DataSetID. Add stores an
 * item, subscribes to that item's UpdatedAlarmStatus, and raises AddedItem. Later status changes
 * on stored items are re-raised as the collection's UpdatedAlarmStatus, with the collection as
 * sender. Items can be looked up directly by data set ID, or by instrument, location, channel,
 * data type and aggregate type through a scan that consults the data set configuration. Items
 * copied in through the Hashtable constructor are stored without that subscription and without
 * AddedItem, so their status changes are not forwarded.
 */
using DortaTra.DataStructures.Alarming;
using DortaTra.DataStructures.DataSets;
using System;
using System.Collections;

namespace DortaTra.Database.Alarming
{
	public class CurrentStatusDataSetCollection : ICollection
    {
        #region Events
        /// <summary>
        /// Each collection instance has its own backing delegates, and each is raised with this
        /// collection as sender.
        /// </summary>
        private EventHandler<EventArgsCurrentStatusDataSet> AddedItemEvent;
        public event EventHandler<EventArgsCurrentStatusDataSet> AddedItem
        {
            add { AddedItemEvent += value; }
            remove { AddedItemEvent -= value; }
        }

        private EventHandler<EventArgsCurrentStatusDataSet> UpdatedAlarmStatusEvent;
        public event EventHandler<EventArgsCurrentStatusDataSet> UpdatedAlarmStatus
        {
            add { UpdatedAlarmStatusEvent += value; }
            remove { UpdatedAlarmStatusEvent -= value; }
        }
        #endregion

        #region Constructors

        /// <summary>
        /// Creates an empty collection
        /// </summary>
        public CurrentStatusDataSetCollection()
        {

        }


		/// <summary>
		/// Allows you to copy items from another collection
		/// </summary>
		/// <param name="hashItems">The collection to copy the elements of</param>
		public CurrentStatusDataSetCollection(Hashtable hashItems)
		{
		    // A null source gives an empty collection.
		    if (null == hashItems) { return; }
		    foreach (DictionaryEntry oEntry in hashItems)
		    {
		        // The source's keys are ignored and items are re-keyed by DataSetID. A value that
		        // is not a CurrentStatusDataSet makes the cast throw. Two items with the same
		        // DataSetID make Hashtable.Add throw ArgumentException.
		        CurrentStatusDataSet oStatus = (CurrentStatusDataSet) oEntry.Value;
		        if (null != oStatus) { m_hashItems.Add(oStatus.DataSetID, oStatus); }
		    }
		}
		
		#endregion

        /// <summary>
        /// Used to add an item to the collection
        /// </summary>
        public Boolean Add(CurrentStatusDataSet status)
        {
            // Null input returns false with no event.
            if ( null == m_hashItems || null == status)
            {
                return false;
            }
            // A duplicate DataSetID returns false. The item already stored stays, and no event
            // fires.
            if (Contains(status.DataSetID))
            {
                return false;
            }
            // The item is stored and subscribed before AddedItem is raised, so a handler can
            // already find it through the indexer.
            m_hashItems.Add(status.DataSetID, status);
            ((CurrentStatus)status).UpdatedAlarmStatus += CurrentStatus_UpdatedAlarmStatus;
            if (null != AddedItemEvent) 
            { 
                AddedItemEvent.Invoke(this, new EventArgsCurrentStatusDataSet(status));
            }
            return true;
        }

        /// <summary>
        /// Retrieve an item
        /// </summary>
        public CurrentStatusDataSet this[Int32 iDataSetID] { get { return GetItemByDataSetId(iDataSetID); } }
        public CurrentStatusDataSet GetItemByDataSetId(Int32 iDataSetID)
        {
            // The Hashtable indexer gives null for an absent key, so an unknown data set ID
            // returns null.
            if (null == m_hashItems)
            {
                return null;
            }
            return (CurrentStatusDataSet)m_hashItems[iDataSetID];
        }
		
		public CurrentStatusDataSet GetByKeys(Int32 iInstrumentID, Int32 iLocationID, Int16 siChannel, DataType typeData)
		{
		    // Matches only data sets whose aggregate type is AggregateFunctionTypes.None.
		    return GetByKeys(iInstrumentID, iLocationID, siChannel, typeData, AggregateFunctionTypes.None);
		}

        /// <summary>
        /// returns the alarm status associated with dataset uniquely identified by the instrument, location, channel, data type, and aggregate type.
        /// the aggregate function must match the data set's aggregate function type.
        /// </summary>
        public CurrentStatusDataSet GetByKeys(Int32 iInstrumentID, Int32 iLocationID, Int16 siChannel, DataType typeData, AggregateFunctionType typeAggregate)
        {
            ConfigDataSet oConfig = null;
            CurrentStatusDataSet oAlarmStatus = null;
            // This is a linear scan over all items. Items whose DataSetID has no configuration in
            // DataSetServices are skipped. Hashtable enumeration order is not fixed, so if several
            // items match, which one comes back is not fixed either.
            foreach (Object oItem in this)
            {
                oAlarmStatus = (CurrentStatusDataSet) oItem;
                if (null == oAlarmStatus) { continue; }
                oConfig = DataSets.DataSetServices.Items[oAlarmStatus.DataSetID];
                if (null != oConfig
                    && iInstrumentID == oConfig.InstrumentID
                    && iLocationID == oConfig.LocationID
                    && siChannel == oConfig.Channel
                    && oConfig.DataType.Equals(typeData)
                    && oConfig.AggregateType.Equals(typeAggregate))
                {
                    return oAlarmStatus;
                }            
            }
            return null;
        }


		#region Required methods to implement ICollection

		public Int32 Count 
        { 
            get
            {
                if (null == m_hashItems)
                {
                    return 0;
                }
                else
                {
                    return m_hashItems.Count;
                }
            }
        }

        /// <summary>
        /// Looks up by DataSetID, the same key Add uses.
        /// </summary>
        public Boolean Contains(Int32 iDataSetID)
        {
            if (null == m_hashItems)
            {
                return false;
            }
            return m_hashItems.Contains(iDataSetID);
        }
		/// <summary>
		/// Enumerates the stored status objects, not DictionaryEntry pairs, which is why GetByKeys
		/// casts each item directly.
		/// </summary>
		public IEnumerator GetEnumerator()
		{
		    if (null == m_hashItems) { return null; }
            return m_hashItems.Values.GetEnumerator();
		}

		public void CopyTo(Array array, Int32 iArrayIndex)
		{
		    if (null == m_hashItems) { return; }
            // Copies the status values that enumeration yields, not DictionaryEntry pairs.
            m_hashItems.Values.CopyTo(array, iArrayIndex);
		}

		#endregion

		#region Required methods to implement ICollection

        /// <summary>
        /// Reports the inner Hashtable's flag. Callers that share the collection across threads
        /// lock SyncRoot.
        /// </summary>
        public Boolean IsSynchronized 
        { 
            get
            {
                if (null == m_hashItems)
                {
                    return false;
                }
                else
                {
                    return m_hashItems.IsSynchronized;
                }
            }
        }
	    /// <summary>
	    /// The inner Hashtable's lock object, for callers that enumerate while another thread may
	    /// call Add.
	    /// </summary>
	    public Object SyncRoot 
        { 
            get
            {
                if (null == m_hashItems)
                {
                    return null;
                }
                return m_hashItems.SyncRoot;
            }
        }
		#endregion

        #region Private Members
        /// <summary>
        /// 256 is only the starting capacity. The table grows past it as items are added.
        /// </summary>
        private readonly Hashtable m_hashItems = new Hashtable(256);

        /// <summary>
        /// Notifying listeners that a status recevied an update
        /// </summary>
        private void CurrentStatus_UpdatedAlarmStatus(Object sender, EventArgs e)
        {
            // The sender is the status item whose alarm status changed. It is wrapped in the event
            // arguments, and the event is re-raised with the collection as sender.
            if (null == sender) { return; }
            if (null != UpdatedAlarmStatusEvent) 
            {
                UpdatedAlarmStatusEvent.Invoke(this, new EventArgsCurrentStatusDataSet((CurrentStatusDataSet)sender));
            }
        }
        #endregion
    }
}
