/*
 * Wraps the BaudRateID enum in a value type that converts to its rate in bits per second and sorts
 * by that rate. Equality compares IDs while ordering compares rates, and IDs outside the listed
 * cases map to a rate of 0. BaudRates hands out a fresh BaudRate for each supported speed.
 */
using DortaTra.DataStructures.Instrumentation.IO;
using System;

namespace DortaTra.Database.Instrumentation.IO
{
    // structure defines a baud rate
    public struct BaudRate : IComparable
    {
        private BaudRateID m_byBaudRateID;

        #region Public

        // init
        public BaudRate(byte byBaudRateID)
        {
            // The byte is cast without a range check, so an undefined ID is stored as is and later
            // yields 0 from ToInteger.
            m_byBaudRateID  = (BaudRateID)byBaudRateID;
        }

        public BaudRate(BaudRateID byBaudRateID)
        {
            m_byBaudRateID  = byBaudRateID;
        }

        // properties
        public BaudRateID ID
        {
            get { return m_byBaudRateID; }
        }

        /// <summary>
        /// Underlying numeric value of the ID.
        /// </summary>
        public byte ByteID
        {
            get { return Convert.ToByte(m_byBaudRateID); }
        }

        /// <summary>
        /// Maps each known ID to its rate, e.g. B9600 to 9600; any other ID gives 0.
        /// </summary>
        public Int32 ToInteger
        {
            get
            {
                switch (m_byBaudRateID)
                {
                    case BaudRateID.B300:
                        return 300;

                    case BaudRateID.B600:
                        return 600;

                    case BaudRateID.B1200:
                        return 1200;

                    case BaudRateID.B2400:
                        return 2400;

                    case BaudRateID.B4800:
                        return 4800;

                    case BaudRateID.B9600:
                        return 9600;

                    case BaudRateID.B14400:
                        return 14400;

                    case BaudRateID.B19200:
                        return 19200;

                    case BaudRateID.B38400:
                        return 38400;

                    case BaudRateID.B57600:
                        return 57600;

                    case BaudRateID.B115200:
                        return 115200;

                    default:
                        return 0;
                }
            }
        }

        public String Name
        {
            // Decimal text of the rate, e.g. "19200"; an unknown ID gives "0".
            get { return ToInteger.ToString(); }
        }

        // object overrides
        public override string ToString()
        {
            return this.Name;
        }
        
        // equals/hashing stuff

        public bool Equals(BaudRate baud)
        {
            // Compares IDs, so equality does not go through the rate table.
            if (this.m_byBaudRateID == baud.m_byBaudRateID)
                return true;
            else
                return false;
        }

        public override bool Equals(object obj)
        {
            return ((null != obj) && (obj is BaudRate) && this.Equals((BaudRate)obj));
        }


        // IComparable methods

        public int CompareTo(BaudRate baud)
        {
            int iResult = 0;

            // Rates are at most 115200, so the difference can't overflow; it is then reduced to
            // its sign. Example: 9600 against 19200 gives -9600, hence -1.
            iResult = this.ToInteger - baud.ToInteger;
            if (0 > iResult)
                return -1;
            else if (0 == iResult)
                return 0;
            else
                return 1;
        }

        /// <summary>
        /// Null and objects of other types count as smaller, so this instance sorts after them.
        /// </summary>
        public int CompareTo(object obj)
        {
            if (null == obj)
                return 1;
            if (!(obj is BaudRate))
                return 1;
            return CompareTo((BaudRate)obj);
        }
        #endregion Public
    }

    /// <summary>
    /// Static shortcuts for each supported rate; the private constructor stops instances, and each
    /// getter builds a new value.
    /// </summary>
    public class BaudRates
    {

        private BaudRates() { }

        #region Public

        public static BaudRate B115200
        {
            get { return new BaudRate(BaudRateID.B115200); }
        }

        public static BaudRate B1200
        {
            get { return new BaudRate(BaudRateID.B1200); }
        }

        public static BaudRate B14400
        {
            get { return new BaudRate(BaudRateID.B14400); }
        }

        public static BaudRate B19200
        {
            get { return new BaudRate(BaudRateID.B19200); }
        }

        public static BaudRate B2400
        {
            get { return new BaudRate(BaudRateID.B2400); }
        }

        public static BaudRate B300
        {
            get { return new BaudRate(BaudRateID.B300); }
        }

        public static BaudRate B38400
        {
            get { return new BaudRate(BaudRateID.B38400); }
        }

        public static BaudRate B4800
        {
            get { return new BaudRate(BaudRateID.B4800); }
        }

        public static BaudRate B57600
        {
            get { return new BaudRate(BaudRateID.B57600); }
        }

        public static BaudRate B600
        {
            get { return new BaudRate(BaudRateID.B600); }
        }

        public static BaudRate B9600
        {
            get { return new BaudRate(BaudRateID.B9600); }
        }

        #endregion Public
    };
}
