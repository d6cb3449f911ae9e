using System;
using System.Globalization;
using System.Runtime.InteropServices;

namespace Bribelio.License
{
    /// <summary>
    /// Dongle access for a HASP HL USB Dongle.
    /// </summary>
    internal class DongleHasp
    {

        #region Enums

        /// <summary>
        /// The different memory location that we will use in the HAPS dongle.
        /// </summary>
        public enum MemoryIndex
        {
            /// <summary>
            /// Product key 1 (there are two required keys).
            /// </summary>
            ProductKey1 = 0,

            /// <summary>
            /// Product key 2 (there are two required keys).
            /// </summary>
            ProductKey2 = 1,

            /// <summary>
            /// Type of product.
            /// </summary>
            LicenseType = 2,

            /// <summary>
            /// Expiration year.
            /// </summary>
            ExpirationYear = 3,

            /// <summary>
            /// Expiration month.
            /// </summary>
            ExpirationMonth = 4,

            /// <summary>
            /// Expiration day.
            /// </summary>
            ExpirationDay = 5,

            /// <summary>
            /// Indicates the maximum number of instruments allowed to connect to the server.
            /// </summary>
            OptionMaxInstruments = 10,
        }

        #endregion

        #region Private Variables

        // The constants found here are defined by the HASP Dongle.
        private const Int16 HASP_SERVICE_IS_HASP = 1;
        private const Int32 HASP_SERVICE_GET_CODE = 2;
        private const Int32 HASP_SERVICE_READ_MEMORY = 3;
        private const Int32 HASP_SERVICE_WRITE_MEMORY = 4;
        private const Int32 HASP_SERVICE_GET_STATUS = 5;
        private const Int32 HASP_SERVICE_GET_ID = 6;
        private const Int32 HASP_SERVICE_GENERATION = 8;
        private const Int32 HASP_SERVICE_NET_STATUS = 9;
        private const Int32 HASP_SERVICE_READ_MEMORY_BLOCK = 50;
        private const Int32 HASP_SERVICE_WRITE_MEMORY_BLOCK = 51;
        private const Int32 HASP_SERVICE_ENCODE_DATA = 60;
        private const Int32 HASP_SERVICE_DECODE_DATA = 61;

        private const Int32 HASP_TYPE_IBM_ALL_HASP25 = 0;
        private const Int32 HASP_TYPE_IBM_ALL_HASP36 = 50;
        private const Int32 HASP_TYPE_NEC_ALL_HASP36 = 60;

        /// <summary>
        /// This pair is built once in the static constructor and passed to every dongle call made
        /// through the parameterless overloads.
        /// </summary>
        private static readonly KeyPair m_pairDongle;

        private const Int32 HASP_PASSWORD1 = 0;
        private const Int32 HASP_PASSWORD2 = 0;

        private const Int32 HASP_MEM_INDEX_PRODUCT_KEY1 = 0;
        private const Int32 HASP_MEM_INDEX_PRODUCT_KEY2 = 1;
        private const Int32 HASP_MEM_INDEX_OPTION_MAX_INSTRUMENTS = 10;

        private const Int32 HASP_SEED_CODE = 100;

        /// <summary>
        /// The size, IN WORDS, of the HASP dongle's total memory. 16-bits per word.
        /// </summary>
        private const Int32 HASP_MEM_WORD_COUNT = 56;

        /// <summary>
        /// Int32 of the type of dongle used for the HASP dongle
        /// </summary>
        private const Int32 HASP_TYPE_DEFAULT = 0;

        #endregion

        #region Public Variables

        /// <summary>
        /// Starts at the Unix epoch.
        /// </summary>
        public static DateTime m_ExpireDateTime = new DateTime(1970, 1, 1, 0, 0, 0, 0);

        [DllImport("haspvb32.dll")]
        private static extern void hasp(Int32 iService, Int32 iSeed, Int32 ipt, Int32 iPassword1, Int32 iPassword2, ref Int32 iRetCode1, ref Int32 iRetCode2, ref Int32 iRetCode3, ref Int32 iRetCode4);

        #endregion

        #region Private Managed Members

        /// <summary>
        /// Instantiating a new DongleHasp is not permitted. No members settings are required.
        /// </summary>
        private DongleHasp()
        {
            // Nothing to do at this time.
        }

        #endregion

        #region Static Constructor

        static DongleHasp()
        {
            // This runs before any static member is used, so the public overloads always have a
            // key pair.
            m_pairDongle = new KeyPair(HASP_PASSWORD1, HASP_PASSWORD2);
        }

        #endregion

        #region Public Members

        /// <summary>
        /// Returns if the dongle is connected.
        /// </summary>
        /// <returns>True if the dongle is connected and Haspvb32.dll was initialized correctly.</returns>
        public static bool IsConnected()
        {
            return IsConnected(m_pairDongle);
        }

        /// <summary>
        /// Returns if the dongle is connected.
        /// </summary>
        /// <param name="pairDongleType">The type of dongle to check for.</param>
        /// <returns>True if the dongle is connected and Haspvb32.dll was initialized correctly.</returns>
        private static bool IsConnected(KeyPair pairDongleType)
        {
            try
            {

                Int32 iRetCode1 = 0;
                Int32 iRetCode2 = 0;
                Int32 iRetCode3 = 0;
                Int32 iRetCode4 = 0;

                // Any nonzero value in the first return code counts as detected.
                hasp(HASP_SERVICE_IS_HASP, HASP_SEED_CODE, HASP_TYPE_DEFAULT, pairDongleType.Key1, pairDongleType.Key2, ref iRetCode1, ref iRetCode2, ref iRetCode3, ref iRetCode4);

                // iRetCode1 will be 1 if the dongle is detected.
                if(0 != iRetCode1)
                {
                    return true;
                }
            }
            catch(Exception ex)
            {
                // Any failure here, including a missing haspvb32.dll, shows a dialog and then
                // reports the dongle as not connected.
                System.Windows.MessageBox.Show(ex.ToString(), "Dongle Exception");
            }

            return false;
        }

        /// <summary>
        /// Returns the id of the hasp dongle.
        /// </summary>
        /// <returns>The Hasp ID of the dongle.</returns>
        public static Int32 GetDongleID()
        {
            return GetDongleID(m_pairDongle);
        }

        /// <summary>
        /// Returns the id of the hasp dongle.
        /// </summary>
        /// <param name="pairDongleType">The type of dongle to check for.</param>
        /// <returns>
        /// The Hasp ID of the dongle.
        /// </returns>
        public static Int32 GetDongleID(KeyPair pairDongleType)
        {
            try
            {
                Int32 iRetCode1 = 0;
                Int32 iRetCode2 = 0;
                // This is preset to nonzero, so a call that never sets a status counts as a
                // failure.
                Int32 iRetCode3 = 1;
                Int32 iRetCode4 = 0;

                hasp(HASP_SERVICE_GET_ID, HASP_SEED_CODE, HASP_TYPE_DEFAULT, pairDongleType.Key1, pairDongleType.Key2, ref iRetCode1, ref iRetCode2, ref iRetCode3, ref iRetCode4);

                // iRetCode3 will be 0 if the call was located was properly executed.
                if(0 != iRetCode3)
                {
                    return 0;
                }

                // The value returned from this call is split into two, 16-bit pieces.
                return Convert.ShortsToInt((Int16)iRetCode2, (Int16)iRetCode1);
            }
            catch(Exception ex)
            {
                System.Windows.MessageBox.Show(ex.ToString(), "Dongle Exception");
            }

            // Zero means both "no ID" and "error", so callers cannot tell these apart.
            return 0;
        }

        /// <summary>
        /// Returns the product keys in the dongle.
        /// </summary>
        /// <returns>The keys on the dongle.</returns>
        public static KeyPair GetProductKeys()
        {
            return GetProductKeys(m_pairDongle);
        }

        /// <summary>
        /// Returns the product keys in the dongle.
        /// </summary>
        /// <param name="pairDongleType">The type of dongle to check for.</param>
        /// <returns>The keys on the dongle.</returns>
        private static KeyPair GetProductKeys(KeyPair pairDongleType)
        {
            // If either word fails to read, KeyPair.Empty is returned and no partial pair is
            // built.
            KeyPair retKeys = KeyPair.Empty;
            Int16 siKey1 = 0;

            if(false == ReadWord(pairDongleType, HASP_MEM_INDEX_PRODUCT_KEY1, ref siKey1))
            {
                return retKeys;
            }

            Int16 siKey2 = 0;
            if(false == ReadWord(pairDongleType, HASP_MEM_INDEX_PRODUCT_KEY2, ref siKey2))
            {
                return retKeys;
            }

            retKeys = new KeyPair(siKey1, siKey2);
            return retKeys;
        }

        /// <summary>
        /// Returns the expiration date from the dongle.
        /// </summary>
        /// <returns>The expiration <see cref="DateTime"/> from the hasp dongle, DateTime.MaxValue if the date could not be read.</returns>
        public static DateTime GetExpirationDate()
        {
            return GetExpirationDate(m_pairDongle);
        }

        /// <summary>
        /// Returns the expiration date from the dongle.
        /// </summary>
        /// <param name="pairDongleType">The type of dongle to check for.</param>
        /// <returns>
        /// The expiration <see cref="DateTime"/> from the hasp dongle.
        /// </returns>
        public static DateTime GetExpirationDate(KeyPair pairDongleType)
        {
            DateTime retDateTime = DateTime.MaxValue;

            Int16 siExpYear = 0;
            Int16 siExpMonth = 0;
            Int16 siExpDay = 0;

            if(false == ReadWord(pairDongleType, (int)MemoryIndex.ExpirationYear, ref siExpYear) ||
                false == ReadWord(pairDongleType, (int)MemoryIndex.ExpirationMonth, ref siExpMonth) ||
                false == ReadWord(pairDongleType, (int)MemoryIndex.ExpirationDay, ref siExpDay))
            {
                // A failed read gives DateTime.MaxValue, which is the same value as an invalid
                // stored date.
                return DateTime.MaxValue;
            }

            retDateTime = DateTime.MaxValue;
            try
            {
                // This allows years 1 to 9998, while the DateTime constructor still rejects dates
                // like February 30 or April 31.
                if(0 < siExpYear
                    && 9999 > siExpYear
                    && 1 <= siExpMonth
                    && 12 >= siExpMonth
                    && 1 <= siExpDay
                    && 31 >= siExpDay)
                {
                    retDateTime = new DateTime(siExpYear, siExpMonth, siExpDay, CultureInfo.InvariantCulture.Calendar);
                }
            }
            catch(Exception ex)
            {
                // An impossible day for its month lands here and shows a dialog, and
                // DateTime.MaxValue is returned.
                System.Windows.MessageBox.Show(ex.ToString(), "Dongle Exception");
            }

            return retDateTime;
        }

        /// <summary>
        /// Reads a short value from the dongle.
        /// </summary>
        /// <param name="iIndex">The index to read.</param>
        /// <param name="siValue">The returned value of the short value read from the memory location.</param>
        /// <returns>True, if the value was read successfully.</returns>
        public static bool ReadWord(Int32 iIndex, ref Int16 siValue)
        {
            return ReadWord(m_pairDongle, iIndex, ref siValue);
        }

        /// <summary>
        /// Reads a short value from the dongle.
        /// </summary>
        /// <param name="pairDongleType">The type of dongle to check for.</param>
        /// <param name="iIndex">The index to read.</param>
        /// <param name="siValue">The returned value of the short value read from the memory location.</param>
        /// <returns>True, if the value was read successfully.</returns>
        private static bool ReadWord(KeyPair pairDongleType, Int32 iIndex, ref Int16 siValue)
        {
            // Valid indexes are 0 to 55, the dongle's 56 sixteen-bit words, so an unset Feature
            // index of Int32.MaxValue is rejected here.
            if(0 > iIndex || HASP_MEM_WORD_COUNT <= iIndex)
            {
                return false;
            }

            try
            {
                Int32 iRetCode1 = iIndex;
                // This is preset to all ones before the call.
                Int32 iRetCode2 = unchecked((Int32)0xFFFFFFFF);
                Int32 iRetCode3 = 1;
                Int32 iRetCode4 = 0;

                hasp(HASP_SERVICE_READ_MEMORY, HASP_SEED_CODE, HASP_TYPE_DEFAULT, pairDongleType.Key1, pairDongleType.Key2, ref iRetCode1, ref iRetCode2, ref iRetCode3, ref iRetCode4);

                // iRetCode3 will be 0 if the call was located was properly executed.
                if(0 != iRetCode3)
                {
                    return false;
                }

                // Only the low 16 bits of the returned value are kept.
                siValue = Convert.IntToShorts(iRetCode2)[0];
                return true;
            }
            catch(Exception ex)
            {
                System.Windows.MessageBox.Show(ex.ToString(), "Dongle Exception");
            }

            return false;
        }

        /// <summary>
        /// Writes the expiration date on the dongle.
        /// </summary>
        /// <param name="dtExpiration">The expiration date.</param>
        /// <returns>True, if successful.</returns>
        public static bool WriteExpirationDate(DateTime dtExpiration)
        {
            // The &= operator does not short-circuit, so all three words are attempted even if one
            // write fails, which can leave a partly written date.
            bool bRetVal = WriteWord((int)MemoryIndex.ExpirationYear, (Int16)dtExpiration.Year);
            bRetVal &= WriteWord((int)MemoryIndex.ExpirationMonth, (Int16)dtExpiration.Month);
            bRetVal &= WriteWord((int)MemoryIndex.ExpirationDay, (Int16)dtExpiration.Day);

            return bRetVal;
        }

        /// <summary>
        /// Writes a short value to the dongle.
        /// </summary>
        /// <param name="iIndex">The index to write.</param>
        /// <param name="siValue">The short value to write to the memory location.</param>
        /// <returns>True, if the value was written successfully.</returns>
        public static bool WriteWord(Int32 iIndex, Int16 siValue)
        {
            return WriteWord(m_pairDongle, iIndex, siValue);
        }

        /// <summary>
        /// Writes a short value to the dongle.
        /// </summary>
        /// <param name="pairDongleType">The type of dongle to check for.</param>
        /// <param name="iIndex">The index to write.</param>
        /// <param name="siValue">The short value to write to the memory location.</param>
        /// <returns>True, if the value was written successfully.</returns>
        private static bool WriteWord(KeyPair pairDongleType, Int32 iIndex, Int16 siValue)
        {
            try
            {
                Int32 iRetCode1 = iIndex;
                // The word goes in the low 16 bits with the high half zero, the same layout
                // ReadWord reads back.
                Int32 iRetCode2 = Convert.ShortsToInt(0, siValue);
                Int32 iRetCode3 = 1;
                Int32 iRetCode4 = 0;

                hasp(HASP_SERVICE_WRITE_MEMORY, HASP_SEED_CODE, HASP_TYPE_DEFAULT, pairDongleType.Key1, pairDongleType.Key2, ref iRetCode1, ref iRetCode2, ref iRetCode3, ref iRetCode4);

                // iRetCode3 will be 0 if the call was located was properly executed.
                if(0 == iRetCode3)
                {
                    return true;
                }
            }
            catch(Exception ex)
            {
                System.Windows.MessageBox.Show(ex.ToString(), "Dongle Exception");
            }

            return false;
        }

        #endregion
    }
}
