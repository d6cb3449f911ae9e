/*
 * Holds one license's contents: its ID, license type, product and option values, expiration,
 * real-time instrument limit, machine and HASP identifiers, where it came from, and optional
 * informational fields. A new instance describes a standard license with no ID, no expiration, an
 * empty key pair product and no real-time instruments. Settings are duplicated with Clone or
 * CopyFrom and compared with Equals, which LicenseStatus uses to decide whether an update changes
 * anything.
 */
using System;

namespace DortaTra.Database.Licensing
{
    public class LicenseSettings : ICloneable
    {
        /// <summary>
        /// Where the license was read from; LicenseStatus skips the machine and HASP ID match and
        /// the file-read check unless this is File.
        /// </summary>
        public enum LicenseSourceType : int
        {
            HASP,
            File,
            None,
        }
        /// <summary>
        /// Zero marks a missing license ID; LicenseIdString returns an empty string for it.
        /// </summary>
        public const int InvalidLicenseId = 0;
        /// <summary>
        /// Digit printed in front of the formatted license ID.
        /// </summary>
        private const int LicenseIdDonglePrefix = 0;
        
         public LicenseSettings()
        {
            m_iLicenseId = LicenseSettings.InvalidLicenseId;
            m_typeLicense = LicenseTypes.Standard;
            // DateTime.MaxValue is the no-expiration marker that ExpirationDateEnabled tests for.
            m_dtExpirationDate = DateTime.MaxValue;
            m_typeProduct = new ProductType(KeyPair.Empty);
            m_iMaxRealTimeInstruments = 0;
            m_MachineID = String.Empty;
            m_HaspID = String.Empty;
            // Starts true, so a fresh instance whose source is File passes
            // LicenseStatus.ValidLicenseFileRead.
            m_ValidLicenseFileRead = true;
            m_LicenseSource = LicenseSettings.LicenseSourceType.None;

            m_CustomerName = String.Empty;
            m_WorkOrderNumber = String.Empty;
            m_RunTime = "unlimited";
            m_LicenseFilePath = String.Empty;
            m_SoftwareVersion = String.Empty;
        }

        public object Clone()
        {
            // MemberwiseClone is a shallow copy: the ProductType struct is copied, but its option
            // list is the same object, so SetOptionType on either copy's product changes both.
            return MemberwiseClone();
        }

        /// <summary>
        /// A null source leaves this instance unchanged. Every field is copied, including the
        /// product, whose option list ends up shared with the source.
        /// </summary>
        public void CopyFrom(LicenseSettings settings)
        {
            if (settings == null)
            {
                return;
            }
            m_iLicenseId = settings.m_iLicenseId;
            m_typeLicense = settings.m_typeLicense;
            m_dtExpirationDate = settings.m_dtExpirationDate;
            m_typeProduct = settings.m_typeProduct;
            m_iMaxRealTimeInstruments = settings.m_iMaxRealTimeInstruments;
            m_MachineID = settings.m_MachineID;
            m_HaspID = settings.m_HaspID;
            m_ValidLicenseFileRead = settings.m_ValidLicenseFileRead;
            m_LicenseSource = settings.m_LicenseSource;

            m_CustomerName = settings.m_CustomerName;
            m_WorkOrderNumber = settings.m_WorkOrderNumber;
            m_RunTime = settings.m_RunTime;
            m_LicenseFilePath = settings.m_LicenseFilePath;
            m_SoftwareVersion = settings.m_SoftwareVersion;
        }

        public Int32 LicenseId
        {
            get
            {
                return m_iLicenseId;
            }
            set
            {
                m_iLicenseId = value;
            }
        }

        public string LicenseIdString
        {
            get
            {
                String HexId = "";

                // Without this check an ID of zero would format as "000-000-000".
                if (m_iLicenseId == LicenseSettings.InvalidLicenseId)
                {
                    return String.Empty;
                }

                // Example: ID 0x1A2B3C4D formats as "1A2B3C4D" and is split 2-3-3, giving
                // "01A-2B3-C4D" after the prefix digit. X8 always yields eight digits, even for
                // negative IDs, so the substrings stay in range.
                HexId = m_iLicenseId.ToString("X8");

                // The license id is shown with a leading zero digit on the UI.
                return String.Format("{0}{1}-{2}-{3}", LicenseIdDonglePrefix, HexId.Substring(0,2),HexId.Substring(2,3), HexId.Substring(5,3));
            }
        }

        public LicenseType LicenseType
        {
            get
            {
                return m_typeLicense;
            }
            set
            {
                m_typeLicense = value;
            }
        }

        public bool ExpirationDateEnabled
        {
            get
            {
                // True unless the date holds the DateTime.MaxValue marker.
                return !(m_dtExpirationDate.Equals(DateTime.MaxValue));

            }
            set
            {
                // Enabling keeps an existing date and only replaces the marker with the current
                // time; disabling puts the marker back, discarding any date set before.
                if (value == true)
                {
                    if (m_dtExpirationDate.Equals(DateTime.MaxValue))
                    {
                        m_dtExpirationDate = DateTime.Now;
                    }
                }
                else
                {
                    m_dtExpirationDate = DateTime.MaxValue;
                }
            }
        }

        public DateTime ExpirationDate
        {
            get
            {
                return m_dtExpirationDate;
            }
            set
            {
                m_dtExpirationDate = value;
            }
        }

        public ProductType Product
        {
            get
            {
                return m_typeProduct;
            }
            set
            {
                m_typeProduct = value;
            }
        }

        public int MaxRealTimeInstruments
        {
            get
            {
                return m_iMaxRealTimeInstruments;
            }
            set
            {
                // The count is clamped to 0..Int16.MaxValue; for example, setting 40000 stores
                // 32767, which SupportsUnlimitedRealTimeInstruments reads as unlimited, and
                // setting -5 stores 0.
                if (value < 0)
                {
                    value = 0;
                }
                else if (value > Int16.MaxValue)
                {
                    value = Int16.MaxValue;
                }
                m_iMaxRealTimeInstruments = value;
            }
        }

        /// <summary>
        /// Indicates if an unlimited number of real time instruments is supported by the current license
        /// </summary>
        public bool SupportsUnlimitedRealTimeInstruments()
        {
            //Int16.MaxValue is an invalid count. This value is used for unlimited.
            return m_iMaxRealTimeInstruments >= Int16.MaxValue;
        }
        /// <summary>
        /// Indicates if real time data acquisition is supported by the current license.
        /// If unlimited then true, else max instruments must be greater than zero.
        /// </summary>
        public bool SupportsRealTimeDataCollection()
        {
            return m_iMaxRealTimeInstruments > 0;
        }

        public string MachineID
        {
            get
            {
                return m_MachineID;
            }
            set
            {
                m_MachineID = value;
            }
        }

        public string HaspID
        {
            get
            {
                return m_HaspID;
            }
            set
            {
                m_HaspID = value;
            }
        }

        public bool ValidLicenseFileRead
        {
            get
            {
                return m_ValidLicenseFileRead;
            }
            set
            {
                m_ValidLicenseFileRead = value;
            }
        }

        public LicenseSourceType LicenseSource
        {
            get
            {
                return m_LicenseSource;
            }
            set
            {
                m_LicenseSource = value;
            }
        }

        /// <summary>
        /// The optional license information fields are not contained in the generated hash.
        /// </summary>
        public string CustomerName
        {
            get
            {
                return m_CustomerName;
            }

            set
            {
                m_CustomerName = value;
            }
        }

        public string WorkOrderNumber
        {
            get
            {
                return m_WorkOrderNumber;
            }

            set
            {
                m_WorkOrderNumber = value;
            }
        }

        public string RunTime
        {
            get
            {
                return m_RunTime;
            }

            set
            {
                m_RunTime = value;
            }
        }

        public string LicenseFilePath
        {
            get
            {
                return m_LicenseFilePath;
            }

            set
            {
                m_LicenseFilePath = value;
            }
        }

        public string SoftwareVersion
        {
            get
            {
                return m_SoftwareVersion;
            }

            set
            {
                m_SoftwareVersion = value;
            }
        }

        public bool IsOptionLicensed(int dongleMemIndex)
        {
            // The option is found by its dongle memory index, for example OptionKeys.OptionGraphs.
            // A product with no entry for the index reports the option as unlicensed, and any
            // positive value counts as licensed. With a freshly constructed product, Graphs is
            // licensed (value 1) and Max Instruments is not (value 0).
            OptionType type = Product.GetOptionType(dongleMemIndex);
            if (type == null)
            {
                return false;
            }
            else
            {
                return type.Value > 0;
            }
        }

        public bool Equals(LicenseSettings settings)
        {
            if (settings == null)
            {
                return false;
            }
            // Equality covers license ID, type, product key pair, expiration, instrument limit,
            // machine ID, source and the option values both products share. HASP ID, the file-read
            // flag and the optional text fields are not compared, so settings that differ only in
            // those count as equal, and LicenseStatus.Update will not copy them.
            bool bOptionsEquals = m_typeProduct.OptionsEqual(settings.Product);
            return ((m_iLicenseId == settings.m_iLicenseId) &&
                     (m_typeLicense.Equals(settings.m_typeLicense)) &&
                     (m_typeProduct.Equals(settings.m_typeProduct)) &&
                     (m_dtExpirationDate.Equals(settings.m_dtExpirationDate)) &&
                     (m_iMaxRealTimeInstruments == settings.m_iMaxRealTimeInstruments) &&
                     (m_MachineID == settings.m_MachineID) &&
                     (m_LicenseSource == settings.m_LicenseSource) &&
                     bOptionsEquals);
        }

        public override bool Equals(Object obj)
        {
            // Null and any object that is not a LicenseSettings compare unequal.
            return ((obj != null) &&
                    (obj is LicenseSettings) &&
                     Equals((LicenseSettings)obj));
        }

        /// <summary>
        /// ID for actual license file/dongle; not string license id shown in UI. (Added v2.60.10.)
        /// </summary>
        private Int32 m_iLicenseId;
        private LicenseType m_typeLicense;
        /// <summary>
        /// Holds DateTime.MaxValue when the license has no expiration.
        /// </summary>
        private DateTime m_dtExpirationDate;
        private ProductType m_typeProduct;
        /// <summary>
        /// Kept within 0..Int16.MaxValue by the property setter; the top value means unlimited.
        /// </summary>
        private Int32 m_iMaxRealTimeInstruments;
        private String m_MachineID;
        private string m_HaspID;
        /// <summary>
        /// If we read the license file and we did not succeed, then we can't rely on its contents. (Added 10/14/2014; v7.18.0)
        /// </summary>
        private bool m_ValidLicenseFileRead;
        /// <summary>
        /// Licenses read from hash files vs. HASP hardware dongle (v7.18.9)
        /// </summary>
        private LicenseSourceType m_LicenseSource;
        /// <summary>
        /// New optional license information fields that are not considered part of the hash or license file. (v8.6.0)
        /// </summary>
        private string m_CustomerName;
        private string m_WorkOrderNumber;
        private string m_RunTime;
        private string m_LicenseFilePath;
        private string m_SoftwareVersion;
    }
}
