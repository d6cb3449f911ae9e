using System;

namespace DortaTra.Database.Licensing
{
    /// <summary>
    /// Wraps the current license settings, where null means no license. Updated is raised only when
    /// Update changes them.
    /// </summary>
    public class LicenseStatus
    {
        public LicenseStatus()
            : this(null)
        {
        }

        public LicenseStatus(LicenseSettings settings) 
        { 
            m_licenseSettings = settings; 
        }

        public event EventHandler<EventArgs> Updated;

        public LicenseSettings License 
        { 
            get 
            { 
                return m_licenseSettings; 
            }
        }

        /// <summary>
        /// No license, or no expiry date, counts as not expired. An expiry equal to the current
        /// time already counts as expired.
        /// </summary>
        public bool HasExpired()
        {
            if (m_licenseSettings == null)
            {
                return false;
            }
            else
            {
                if (!m_licenseSettings.ExpirationDateEnabled)
                {
                    return false;
                }
                else
                {
                    return (m_licenseSettings.ExpirationDate.CompareTo(DateTime.Now) <= 0);
                }
            }
        }

        public bool HasLicense()
        {
            return m_licenseSettings != null;
        }

        public bool HasNotExpired()
        {
            return !HasExpired();
        }

        public bool IsNotValid()
        {
            return !IsValid();
        }

        public bool IsValid()
        {
            // HasLicense must come first. The later checks read m_licenseSettings without a null
            // check, and short-circuiting keeps them from running on null. The product check
            // compares key pairs only.
            return HasLicense() &&
                   HasNotExpired() &&
                   m_licenseSettings.Product.Equals(ProductTypes.ThisApplication) &&
                   (ValidLicenseFileRead() && 
                    MachineIDMatched());
                
        }
        /// <summary>
        /// Looking for machine ID and or HASP ID match. (Corrected for 1.2, 2.0, 2.5, and 2.6 products.)
        /// But we only check them for licenses read from hash file, NOT HASP hardware dongle, as this check is unnecessary and requires a 
        /// separate licensing dongle for each machine.
        /// </summary>
        public bool MachineIDMatched()
        {
            // Requires non-null settings. A file license with neither a machine id nor a HASP id
            // never matches. Dongle and None sources always match.
            if (LicenseSettings.LicenseSourceType.File == m_licenseSettings.LicenseSource)//Hash file, check match
            {
                if ((m_licenseSettings.HaspID.Length > 0) && (m_licenseSettings.MachineID.Length > 0))
                {
                    return ((m_licenseSettings.MachineID.Equals(LicenseServices.MachineID)) && (m_licenseSettings.HaspID.Equals(LicenseServices.HaspID)));
                }
                else if (m_licenseSettings.MachineID.Length > 0)
                {
                    return (m_licenseSettings.MachineID.Equals(LicenseServices.MachineID));
                }
                else if (m_licenseSettings.HaspID.Length > 0)
                {
                    return (m_licenseSettings.HaspID.Equals(LicenseServices.HaspID));
                }
                return false;
            }
            else//HASP hardware dongle
            {
                return true;
            }
        }

        /// <summary>
        /// Returns true and raises Updated only on a change; both null is no change. When both
        /// sides are non-null, values are copied into the held object so existing holders of
        /// License see them. Otherwise the reference is replaced, and the caller's object itself is
        /// kept.
        /// </summary>
        public bool Update(LicenseSettings settings)
        {
            bool bUpdated = false;

            if ((m_licenseSettings != null) && (settings != null))
            {
                if (!m_licenseSettings.Equals(settings))
                {
                    m_licenseSettings.CopyFrom(settings);
                    bUpdated = true;
                }
            }
            else if ((m_licenseSettings != null) && (settings == null))
            {
                // Do not use CopyFrom for null settings
                m_licenseSettings = settings;
                bUpdated = true;
            }
            else if ((m_licenseSettings == null) && (settings != null))
            {
                // Do not use CopyFrom for null m_licenseSettings
                m_licenseSettings = settings;
                bUpdated = true;
            }

            if (bUpdated && (Updated != null))
            {
                Updated(this, EventArgs.Empty);
            }
            return bUpdated;
        }
        /// <summary>
        /// If HASP - no check needed true.
        /// If File - the license file must have been read successfully.
        /// </summary>
        public bool ValidLicenseFileRead()
        {
            // Only File sources depend on the read flag. HASP and None always pass. Requires
            // non-null settings.
            return ((LicenseSettings.LicenseSourceType.File != m_licenseSettings.LicenseSource) ||
                    (m_licenseSettings.ValidLicenseFileRead)); 
        }

        private LicenseSettings m_licenseSettings;
    }
}
