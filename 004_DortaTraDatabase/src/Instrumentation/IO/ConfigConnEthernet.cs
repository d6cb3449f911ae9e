using System;
using System.Net;
using DortaTra.Core;
using DortaTra.DataStructures.Instrumentation.IO;
using Logging;

namespace DortaTra.Database.Instrumentation.IO
{
    public abstract class ConfigConnEthernet : ConfigConn
    {
        /// <summary>
        /// Port bounds 1 to 65535; the Port setter itself accepts any value.
        /// </summary>
        public const int MinPortNumber  = 1;
        public const int MaxPortNumber  = 65535;

        private IPAddress   m_ipAddress;
        private int         m_iPort;

        #region Public 

        // init members
        public ConfigConnEthernet() : this(IPAddress.Parse("0.0.0.0"))
        { }

        public ConfigConnEthernet(IPAddress ipAddress) : this(ipAddress, 502)
        { }

        /// <summary>
        /// Assigning through the properties sets WasModified, hence the reset afterwards. A null
        /// address is ignored by the setter and leaves the field null.
        /// </summary>
        public ConfigConnEthernet(IPAddress ipAddress, int iPort)
        {
            this.IPAddress      = ipAddress;
            this.Port           = iPort;
            this.WasModified    = false;
        }

        // ConfigConn methods
        public override object Clone()
        {
            ConfigConnEthernet cfg = null;

            // this handles members w/ primitive typing
            // must manualy clone referenced objects
            cfg = (ConfigConnEthernet)this.MemberwiseClone();
            if (cfg == null)
                return null;

            try
            {
                // Re-parsing the text gives the copy a separate IPAddress; if that throws,
                // including for a null address, the error is logged and the copy falls back to
                // 0.0.0.0.
                cfg.IPAddress = IPAddress.Parse(m_ipAddress.ToString());
            }
            catch (Exception e)
            {
                DiagnosticServices.Log(e);
                try
                {
                    cfg.IPAddress = IPAddress.Parse("0.0.0.0");
                }
                catch { }
            }

            return cfg;
        }

        public override string Name
        {
            get
            {
                // Formats the address, then the port, into the resource string.
                return string.Format(Strings.IOConnectionEthernetConfigName, m_ipAddress.ToString(), m_iPort);
            }
        }

        public IPAddress IPAddress
        {
            get { return m_ipAddress; }
            set 
            {
                // Null is ignored, so the address can't be cleared once set.
                if (value == null)
                    return;
                if (!value.Equals(m_ipAddress))
                {
                    m_ipAddress     = value;
                    WasModified     = true;
                }
            }
        }

        public int Port
        {
            get { return m_iPort; }
            set 
            {
                if (m_iPort != value)
                {
                    m_iPort         = value;
                    WasModified     = true;
                }
            }
        }

        // equals/hashing stuff

        public bool Equals(ConfigConnEthernet cfgEthernet)
        {
            // An instance whose address is null is never equal to anything, not even itself.
            if (cfgEthernet == null)
                return false;

            if (m_ipAddress == null)
                return false;
            if (!m_ipAddress.Equals(cfgEthernet.m_ipAddress))
                return false;

            if (m_iPort != cfgEthernet.m_iPort)
                return false;

            return true;
        }

        public override bool Equals(object obj)
        {
            return ((null != obj) && (obj is ConfigConnEthernet) && this.Equals((ConfigConnEthernet)obj));
        }

        #endregion Public
    }
}
