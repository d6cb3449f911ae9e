using System;

namespace Bribelio.License
{
    /// <summary>
    /// Utility class for converting int and short data types.
    /// </summary>
    internal class Convert
    {
        /// <summary>
        /// Creates an instance of the Convert class.
        /// </summary>
        private Convert() { }

        /// <summary>
        /// Converts two sorts into an integer.
        /// </summary>
        /// <param name="siHigh">
        /// The short that represents the high (left-most) bytes.
        /// </param>
        /// <param name="siLow">
        /// The short that represents the low (right-most) bytes.
        /// </param>
        /// <returns>
        /// The 32-bit integer value that was converted from the shorts.
        /// </returns>
        public static int ShortsToInt(short siHigh, short siLow)
        {
            // BitConverter follows the machine's byte order, so the assembly below assumes
            // little-endian and puts the high short in the top 16 bits.
            byte[] tmpHigh = BitConverter.GetBytes(siHigh);
            if(null == tmpHigh)
            {
                return 0;
            }

            if(2 > tmpHigh.Length)
            {
                return 0;
            }

            byte[] tmpLow = BitConverter.GetBytes(siLow);
            if(null == tmpLow)
            {
                return 0;
            }

            if(2 > tmpLow.Length)
            {
                return 0;
            }


//The four bytes are assembled with the low short first and then converted
//into a single int.
            byte[] tmpIntVal = new byte[4];
            // On little-endian, ShortsToInt(1, 2) gives 0x00010002 = 65538, and ShortsToInt(0, -1)
            // gives 65535 because the low short's sign is not extended.
            tmpIntVal[0] = tmpLow[0];
            tmpIntVal[1] = tmpLow[1];
            tmpIntVal[2] = tmpHigh[0];
            tmpIntVal[3] = tmpHigh[1];

            return BitConverter.ToInt32(tmpIntVal, 0);
        }

        /// <summary>
        /// Converts a 32-bit integer into a two-element short[] array.
        /// </summary>
        /// <param name="iValue">The integer to convert.</param>
        /// <returns>
        /// A two-element short[] array that represents the passed in integer.
        /// </returns>
        public static short[] IntToShorts(Int32 iValue)
        {
            short[] retShorts = new short[2];
            byte[] tmpRetVal = BitConverter.GetBytes(iValue);
            if(null != tmpRetVal && 4 == tmpRetVal.Length)
            {
                // Element 0 is the low 16 bits and element 1 the high 16 bits on little-endian, so
                // 65538 becomes {2, 1}, the reverse of ShortsToInt's argument order.
                retShorts[0] = BitConverter.ToInt16(tmpRetVal, 0);
                retShorts[1] = BitConverter.ToInt16(tmpRetVal, 2);
            }

            // If the byte check fails, the result stays {0, 0}.
            return retShorts;
        }
    }
}
