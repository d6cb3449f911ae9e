/*
 * Typed collection of Ethernet connection configs on top of the shared Hashtable. After each
 * successful Add or Remove updates the table, exactly one AddedItem or RemovedItem event is
 * raised; rejected calls raise none. GetByIPAddress does a linear search over the values.
 */
using System;
using System.Net;

namespace DortaTra.Database.Instrumentation.IO
{
    public class ConfigConnEthernetCollection : ConfigConnCollection
    {
        private EventHandler<EventArgsConfigConnEthernet> AddedItemEvent;
        private EventHandler<EventArgsConfigConnEthernet> RemovedItemEvent;

        #region Public

        public event EventHandler<EventArgsConfigConnEthernet> AddedItem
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

        public event EventHandler<EventArgsConfigConnEthernet> RemovedItem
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

        /// <summary>
        /// Returns false for a null config or an ID already present, so the first config stored
        /// under an ID stays.
        /// </summary>
        public bool Add(ConfigConnEthernet cfgConn)
        {
            if (m_colConfigs == null || cfgConn == null)
                return false;

            if (Contains(cfgConn.ConnectionID))
                return false;

            m_colConfigs.Add(cfgConn.ConnectionID, cfgConn);

            if (AddedItemEvent != null)
                AddedItemEvent(this, new EventArgsConfigConnEthernet(cfgConn));

            return true;
        }

        /// <summary>
        /// Looks the config up first so the event can carry it; an unknown ID returns false.
        /// </summary>
        public override bool Remove(int iConnID)
        {
            ConfigConnEthernet cfgConn = null;

            cfgConn = this[iConnID];
            if (cfgConn == null)
                return false;

            m_colConfigs.Remove(iConnID);

            if (RemovedItemEvent != null)
                RemovedItemEvent(this, new EventArgsConfigConnEthernet(cfgConn));

            return true;
        }

        /// <summary>
        /// A missing ID gives null, since Hashtable returns null for absent keys.
        /// </summary>
        public ConfigConnEthernet this[int iConnID]
        {
            get
            {
                if (m_colConfigs == null)
                    return null;

                return (ConfigConnEthernet)m_colConfigs[iConnID];
            }
        }

        /// <summary>
        /// Returns the first config with an equal address in Hashtable order, which is unspecified
        /// when several share an address; null if none matches.
        /// </summary>
        public ConfigConnEthernet GetByIPAddress(IPAddress IPAddress)
        {
            ConfigConnEthernet cfg = null;

            foreach (object o in this)
            {
                cfg = (ConfigConnEthernet)o;
                if (cfg != null)
                {
                    if (cfg.IPAddress.Equals(IPAddress))
                        return cfg;
                }
            }
            return null;
        }

        #endregion Public
    }
}
