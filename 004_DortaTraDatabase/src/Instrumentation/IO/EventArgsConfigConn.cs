/*
 * Event arguments for the serial and Ethernet config collections, each carrying the config that
 * was added or removed; the reference may be null and is never changed after construction.
 */
using System;

namespace DortaTra.Database.Instrumentation.IO
{
    public class EventArgsConfigConnSerial : EventArgs
    {
        private ConfigConnSerial    m_cfgConn   = null;

        public EventArgsConfigConnSerial(ConfigConnSerial cfgConn)
        {
            m_cfgConn   = cfgConn;
        }

        public ConfigConnSerial Config
        {
            get { return m_cfgConn; }
        }
    }

    public class EventArgsConfigConnEthernet : EventArgs
    {
        private ConfigConnEthernet    m_cfgConn   = null;

        public EventArgsConfigConnEthernet(ConfigConnEthernet cfgConn)
        {
            m_cfgConn   = cfgConn;
        }

        public ConfigConnEthernet Config
        {
            get { return m_cfgConn; }
        }
    }
}
