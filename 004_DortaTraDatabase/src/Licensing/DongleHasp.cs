using System;
using System.Runtime.InteropServices;
using DortaTra.Core;

namespace DortaTra.Database.Licensing
{
    public class DongleHasp
    {
        private const short HASP_SERVICE_IS_HASP = 1;
        private const int HASP_SERVICE_GET_CODE = 2;
        private const int HASP_SERVICE_READ_MEMORY = 3;
        private const int HASP_SERVICE_WRITE_MEMORY = 4;
        private const int HASP_SERVICE_GET_STATUS = 5;
        private const int HASP_SERVICE_GET_ID = 6;
        private const int HASP_SERVICE_GENERATION = 8;
        private const int HASP_SERVICE_NET_STATUS = 9;
        private const int HASP_SERVICE_READ_MEMORY_BLOCK = 50;
        private const int HASP_SERVICE_WRITE_MEMORY_BLOCK = 51;
        private const int HASP_SERVICE_ENCODE_DATA = 60;
        private const int HASP_SERVICE_DECODE_DATA = 61;
        private const int HASP_TYPE_IBM_ALL_HASP25 = 0;
        private const int HASP_TYPE_IBM_ALL_HASP36 = 50;
        private const int HASP_TYPE_NEC_ALL_HASP36 = 60;
        private const int HASP_PASSWORD1 = 3197;
        private const int HASP_PASSWORD2 = 14531;
        private const int HASP_MEM_INDEX_PRODUCT_KEY1 = 0;
        private const int HASP_MEM_INDEX_PRODUCT_KEY2 = 1;
        private const int HASP_MEM_INDEX_OPTION_MAX_INSTRUMENTS = 10;
        private const int HASP_SEED_CODE = 100;
        private const int HASP_MEM_WORD_COUNT = 56;
        private const int HASP_TYPE_DEFAULT = HASP_TYPE_IBM_ALL_HASP25;

        [DllImport("haspvb32.dll")]
        private static extern void hasp(
            int iService,
            int iSeed,
            int ipt,
            int iPassword1,
            int iPassword2,
            ref int iRetCode1,
            ref int iRetCode2,
            ref int iRetCode3,
            ref int iRetCode4
            );

        private DongleHasp() { }

        static DongleHasp()
        {
            m_pairDongle = new KeyPair(HASP_PASSWORD1, HASP_PASSWORD2);
        }

        public static bool IsConnected()
        {
            return IsConnected(m_pairDongle);
        }

        private static bool IsConnected(KeyPair pairDongleType)
        {
            int iRetCode1 = 0;
            int iRetCode2 = 0;
            int iRetCode3 = 0;
            int iRetCode4 = 0;

            try
            {
                iRetCode1 = 0;
                hasp(
                    HASP_SERVICE_IS_HASP,
                    HASP_SEED_CODE,
                    HASP_TYPE_DEFAULT,
                    pairDongleType.Key1,
                    pairDongleType.Key2,
                    ref iRetCode1,
                    ref iRetCode2,
                    ref iRetCode3,
                    ref iRetCode4
                    );
                if (iRetCode1 != 0)
                {
                    return (true);
                }
            }
            catch (Exception exception)
            {
                Logging.DiagnosticServices.Log(exception);
            }

            return (false);
        } // End IsConnected()

        public static int GetDongleID()
        {
            return GetDongleID(m_pairDongle);
        } // End GetDongleID()


        public static int GetDongleID(KeyPair pairDongleType)
        {
            int iRetCode1 = 0;
            int iRetCode2 = 0;
            int iRetCode3 = 0;
            int iRetCode4 = 0;
            byte[] bytesID = null;
            byte[] bytesTemp = null;
            int lID = 0;

            try
            {
                //  Retrieve the dongle ID  // 
                iRetCode3 = 1;
                hasp(
                    HASP_SERVICE_GET_ID,
                    HASP_SEED_CODE,
                    HASP_TYPE_DEFAULT,
                    pairDongleType.Key1,
                    pairDongleType.Key2,
                    ref iRetCode1,
                    ref iRetCode2,
                    ref iRetCode3,
                    ref iRetCode4
                    );
                if (iRetCode3 != 0)
                {
                    return (0);
                }

                //  Convert the ID from two 16-bit integers to one 32-bit integer  // 
                bytesID = BitConverter.GetBytes(iRetCode1);
                bytesTemp = BitConverter.GetBytes(iRetCode2);
                bytesID[2] = bytesTemp[0];
                bytesID[3] = bytesTemp[1];
                lID = BitConverter.ToInt32(bytesID, 0);

                //  Return the ID  // 
                return (lID);
            }
            catch (Exception exception)
            {
                Logging.DiagnosticServices.Log(exception);
            }

            return (0);
        } // End GetDongleID()


        public static KeyPair GetProductKeys()
        {
            return GetProductKeys(m_pairDongle);
        } // End GetProductKeys()


        private static KeyPair GetProductKeys(KeyPair pairDongleType)
        {
            KeyPair pairProductKeys = new KeyPair();
            short siKey1 = 0;
            short siKey2 = 0;

            pairProductKeys = KeyPair.Empty;

            if (!ReadWord(pairDongleType, HASP_MEM_INDEX_PRODUCT_KEY1, ref siKey1))
            {
                return (pairProductKeys);
            }
            if (!ReadWord(pairDongleType, HASP_MEM_INDEX_PRODUCT_KEY2, ref siKey2))
            {
                return (pairProductKeys);
            }

            pairProductKeys = new KeyPair(Convert.ToInt32(siKey1), Convert.ToInt32(siKey2));
            return (pairProductKeys);
        }


        public static DateTime GetExpirationDate()
        {
            return GetExpirationDate(m_pairDongle);
        }

        public static DateTime GetExpirationDate(KeyPair pairDongleType)
        {
            System.DateTime dtExpiration = new System.DateTime();
            short siYear = 0;
            short siMonth = 0;
            short siDay = 0;


            if (!ReadWord(pairDongleType, 3, ref siYear) || !ReadWord(pairDongleType, 4, ref siMonth) || !ReadWord(pairDongleType, 5, ref siDay))
            {
                //  This feature is disabled  // 
                return (System.DateTime.MaxValue);
            }

            dtExpiration = System.DateTime.MaxValue;
            try
            {
                if (siYear > 0 && siYear < 9999 && siMonth >= 1 && siMonth <= 12 && siDay >= 1 && siDay <= 31)
                {
                    dtExpiration = new System.DateTime(Convert.ToInt32(siYear), Convert.ToInt32(siMonth), Convert.ToInt32(siDay), System.Globalization.CultureInfo.InvariantCulture.Calendar);
                }
            }
            catch (Exception exception)
            {
                Logging.DiagnosticServices.Log(exception);
            }
            return (dtExpiration);
        } // End GetExpirationDate()

        public static bool ReadWord(int iIndex, ref short siValue)
        {
            return ReadWord(m_pairDongle, iIndex, ref siValue);
        } // End ReadWord()

        private static bool ReadWord(KeyPair pairDongleType, int iIndex, ref short siValue)
        {
            int iRetCode1 = 0;
            int iRetCode2 = 0;
            int iRetCode3 = 0;
            int iRetCode4 = 0;

            if (iIndex < 0 || iIndex >= HASP_MEM_WORD_COUNT)
            {
                return (false);
            }

            try
            {
                iRetCode1 = iIndex;
                iRetCode2 = -1;
                iRetCode3 = 1;
                iRetCode4 = 0;
                hasp(
                    HASP_SERVICE_READ_MEMORY,
                    HASP_SEED_CODE,
                    HASP_TYPE_DEFAULT,
                    pairDongleType.Key1,
                    pairDongleType.Key2,
                    ref iRetCode1,
                    ref iRetCode2,
                    ref iRetCode3,
                    ref iRetCode4
                    );
                if (iRetCode3 != 0)
                {
                    return (false);
                }
                siValue = Convert.ToInt16(ExpressConvert.IntToShorts(iRetCode2)[0]);
                return (true);
            }
            catch (Exception exception)
            {
                Logging.DiagnosticServices.Log(exception);
            }
            return (false);
        } // End ReadWord()

        private static bool WriteWord(KeyPair pairDongleType, int iIndex, short siValue)
        {
            int iRetCode1 = 0;
            int iRetCode2 = 0;
            int iRetCode3 = 0;
            int iRetCode4 = 0;

            try
            {
                iRetCode1 = iIndex;
                iRetCode2 = Convert.ToInt32(ExpressConvert.ShortsToInt(0, siValue));
                iRetCode3 = 1;
                iRetCode4 = 0;
                hasp(
                    HASP_SERVICE_WRITE_MEMORY,
                    HASP_SEED_CODE,
                    HASP_TYPE_DEFAULT,
                    pairDongleType.Key1,
                    pairDongleType.Key2,
                    ref iRetCode1,
                    ref iRetCode2,
                    ref iRetCode3,
                    ref iRetCode4
                    );
                if (iRetCode3 == 0)
                {
                    return (true);
                }
            }
            catch (Exception exception)
            {
                Logging.DiagnosticServices.Log(exception);
            }

            return (false);
        } // End WriteWord()

        //  Member objects  // 
        private static readonly KeyPair m_pairDongle;
    } // End class DongleHasp


    /*  SPEC

    *	iRetCode1 is set by service #  //
    service #	iRetCode1  (after hasp() returns)
    1 (HASP_SERVICE_IS_HASP)		device count 			(useful for net use) 
                                    - or - 
                                    1 (yes, it is a Development HASP) 
    2   (HASP_SERVICE_GET_CODE)		the low 16 bits of the result from the challenge/response manipulation of the input value 
    5   (HASP_SERVICE_GET_STATUS)	the lower 16 bits of the HASP status 
    6   (HASP_SERVICE_GET_ID)		the low 16-bit word of the HASP ID
    8   (HASP_SERVICE_GENERATION)	the lower 16 bits of the HASP version number
    9   (HASP_SERVICE_NET_STATUS)	can be ignored
    50  (HASP_SERVICE_READ_MEMORY_BLOCK)	should not get a return here (segmentation failure)
    51  (HASP_SERVICE_WRITE_MEMORY_BLOCK)	should not get a return here (segmentation failure)
    60	(HASP_SERVICE_ENCODE_DATA)	result of the encrypted data 
    61	(HASP_SERVICE_DECODE_DATA)	result of the decrypted data  
    Other						You should not get a return for services 3 and 4 
    Advanced services that you can safely ignore  //


    *	iRetCode2 is set by service #  //
    service #	iRetCode2
    get ID		the high 16-bit word of the HASP ID


    *	iRetCode3 is set by service 3 / 4  //
    service #	iRetCode3  (after hasp() returns)
    3			0 (OK), 
                HASP_INVALID_BLOCK (Segmentation Failure), 
                HASP_MEM_RANGE (Memory address does not exist)
                HASP_NO_DEVICE (No device is connected)
    4			0 (OK)
                HASP_INVALID_BLOCK (Segmentation Failure)
                HASP_MEM_RANGE (Memory address does not exist)
                HASP_READ_ONLY (Write attempted on a write protected address)
                HASP_NO_DEVICE (No device is connected)


    *	iRetCode4 returns the high word of the read value for service 3  //
    */
} // End namespace DortaTra.Database.Licensing
