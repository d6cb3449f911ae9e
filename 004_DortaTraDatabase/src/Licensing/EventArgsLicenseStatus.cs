/*
 * Carries the LicenseStatus that LicenseMonitor passes to UpdatedLicense subscribers, set at
 * construction and exposed read-only.
 */
using System;

namespace DortaTra.Database.Licensing
{
    public class EventArgsLicenseStatus : EventArgs
    {
        public EventArgsLicenseStatus(LicenseStatus status)
        {
            m_status = status;
        }
        public LicenseStatus Status
        {
            get
            {
                return (m_status);
            }
        }
        private LicenseStatus m_status;
    }
}
