/*
 * Wraps a LicenseTypeID value so license types can be compared, hashed, converted to an integer
 * and shown as localized text. Two instances are equal exactly when their IDs match. The hash code
 * is the ID's integer value, so equal instances always hash alike.
 */
using System;

namespace DortaTra.Database.Licensing
{
    public struct LicenseType
    {
        public LicenseType(LicenseTypeID iTypeID)
        {
            this.m_iTypeID = iTypeID;
        }

        public LicenseTypeID ID
        {
            get
            {
                return m_iTypeID;
            }
        }

        public Int32 ToInteger
        {
            get
            {
                // Convert.ToInt32 on the enum gives its underlying numeric value.
                return Convert.ToInt32(m_iTypeID);
            }
        }

        public override string ToString()
        {
            String sType = "";

            // Each known ID maps to a text resource from DortaTra.Core.Strings. Any other ID,
            // including values cast from unlisted integers, falls through to the unknown-product
            // text.
            if (m_iTypeID == LicenseTypeID.Standard)
            {
                sType = Convert.ToString(DortaTra.Core.Strings.LicenseTypeStandard);
            }
            else if (m_iTypeID == LicenseTypeID.Subscription)
            {
                sType = Convert.ToString(DortaTra.Core.Strings.LicenseTypeSubscription);
            }
            else if (m_iTypeID == LicenseTypeID.Demo)
            {
                sType = Convert.ToString(DortaTra.Core.Strings.LicenseTypeDemo);
            }
            else if (m_iTypeID == LicenseTypeID.FreeTrial)  // Added for 3.0.3
            {
                sType = Convert.ToString(DortaTra.Core.Strings.LicenseTypeFreeTrial);
            }
            else if (m_iTypeID == LicenseTypeID.Beta)  // Added 10/24/2014 for 7.2.0
            {
                sType = Convert.ToString(DortaTra.Core.Strings.LicenseTypeDemo);
            }
            else
            {
                sType = Convert.ToString(DortaTra.Core.Strings.ProductTypeUnknown);
            }

            return sType;
        }

        public override int GetHashCode()
        {
            return this.ToInteger;
        }

        public bool Equals(LicenseType type)
        {
            return (this.m_iTypeID == type.m_iTypeID);
        }

        public override bool Equals(Object obj)
        {
            // Null and objects of any other type compare unequal.
            return ((obj != null) &&
                    (obj is LicenseType) &&
                     this.Equals((LicenseType)obj));
        }

        private LicenseTypeID m_iTypeID;
    }
}
