/*
 * Typed collection of serial connection configs over the shared Hashtable. A successful Add or
 * Remove updates the table and then raises AddedItem or RemovedItem with the affected config;
 * rejected calls raise nothing. GetByComPort searches the values linearly.
 */
using System;

namespace DortaTra.Database.Instrumentation.IO
{
    public class ConfigConnSerialCollection : ConfigConnCollection
    {
        private EventHandler<EventArgsConfigConnSerial> AddedItemEvent;
        private EventHandler<EventArgsConfigConnSerial> RemovedItemEvent;

        #region Public

        public event EventHandler<EventArgsConfigConnSerial> AddedItem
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

        public event EventHandler<EventArgsConfigConnSerial> RemovedItem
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
        /// Returns false for null or for a connection ID already stored; an existing entry is never
        /// replaced.
        /// </summary>
        public bool Add(ConfigConnSerial cfgConn)
        {
            if (m_colConfigs == null || cfgConn == null)
                return false;

            if (Contains(cfgConn.ConnectionID))
                return false;

            m_colConfigs.Add(cfgConn.ConnectionID, cfgConn);

            if (AddedItemEvent != null)
                AddedItemEvent(this, new EventArgsConfigConnSerial(cfgConn));

            return true;
        }

        /// <summary>
        /// Fetches the config before removal so RemovedItem can carry it; an unknown ID returns
        /// false.
        /// </summary>
        public override bool Remove(int iConnID)
        {
            ConfigConnSerial cfgConn = null;

            cfgConn = this[iConnID];
            if (cfgConn == null)
                return false;

            m_colConfigs.Remove(iConnID);

            if (RemovedItemEvent != null)
                RemovedItemEvent(this, new EventArgsConfigConnSerial(cfgConn));

            return true;
        }

        public ConfigConnSerial this[int iConnID]
        {
            get
            {
                if (m_colConfigs == null)
                    return null;

                return (ConfigConnSerial)m_colConfigs[iConnID];
            }
        }

        /// <summary>
        /// Returns the first config whose ComPort equals the number, in Hashtable order; null if
        /// none matches.
        /// </summary>
        public ConfigConnSerial GetByComPort(int iComPort)
        {
            ConfigConnSerial cfg = null;

            foreach (object o in this)
            {
                cfg = (ConfigConnSerial)o;
                if (cfg != null)
                {
                    if (iComPort == cfg.ComPort)
                        return cfg;
                }
            }
            return null;
        }

        #endregion Public
    }
}
