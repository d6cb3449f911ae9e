using System;
using System.Text;
using System.Globalization;
using Logging;

namespace DortaTra.Core
{
	/// <summary>
	/// Standalone functions for data convertor.
	/// </summary>
	public class ExpressConvert
	{
		private ExpressConvert()
		{
		}

		/// <summary>
		/// Converts an array of numbers to a string.
		/// </summary>
		/// <param name="lstInts">Numbers array.</param>
		/// <param name="iFirst">Index of the first element.</param>
		/// <param name="iLast">Index of the last element.</param>
		/// <returns>String containing the values.</returns>
		/// <remarks>
		/// <para> Function checks if the last element is zero to stop the conversion otherwise converts the array
		/// until the last element. For example if the array size is for example 64 but only 32 first
		/// bytes form meaningful string it is enough to pass iLast equal to 31. If we would pass 63 as
		/// the last parameter we would get 63 more not viable characters (formally non-empty but non printable).
		/// </para>
		/// </remarks>
		public static string ShortsToStr(short[] lstInts, int iFirst, int iLast)
		{
			// Each short packs two characters, high byte first. For example 0x4142 gives "AB".
			StringBuilder sbStrTmp = new StringBuilder(string.Empty);
			int nCounter;
			int nAscii;

			// sbStrTmp can never be null here. Only the null array check has an effect.
			if (sbStrTmp == null || lstInts == null)
			{
				return string.Empty;
			}

			if (iFirst > iLast || iFirst > lstInts.GetUpperBound(0))
			{
				return string.Empty;
			}

			// An iLast past the end is clamped rather than rejected, so a caller may pass a fixed
			// buffer size.
			if (iLast > lstInts.GetUpperBound(0))
			{
				iLast = lstInts.GetUpperBound(0);
			}

			try
			{
				for (nCounter = iFirst; nCounter <= iLast; nCounter++)
				{
					// The sign-free shift keeps a negative short from filling the high byte with
					// ones, so 0x8041 gives 0x80 and not 0xFF80.
					nAscii = Convert.ToInt32(ShiftRightInt(lstInts[nCounter], 8));

					// A zero byte in either half ends the string, so an odd-length string stops
					// mid-word at the padding byte.
					if (nAscii == 0)
					{
						break;
					}

					sbStrTmp.Append(Convert.ToChar(nAscii));

					// Convert.ToInt32 keeps the sign, so the & 255 mask is needed to take only the
					// low byte.
					nAscii = Convert.ToInt32(lstInts[nCounter]) & 255;

					if (nAscii == 0)
					{
						break;
					}

					sbStrTmp.Append(Convert.ToChar(nAscii));

				}
			}
			catch (Exception ex)
			{
				// An exception is logged and the characters built so far are returned.
				DiagnosticServices.Log(ex);
			}

			return sbStrTmp.ToString();
		}  


		/// <summary>
		/// Converts a portion of a string to number array.
		/// </summary>
		///	<param name="sBuf">String to convert.</param>
		/// <param name="iCharFirst">Index of the first character.</param>
		/// <param name="iCharLast">Index of the last character.</param>
		/// <returns>Number array containing provided string.</returns>
		public static short[] StrToShorts(string sBuf, int iCharFirst, int iCharLast)
		{
			short[] lstRetVal = null;

			int nLenStr;
			int nCount;
			short nByte = 0;

			if (sBuf == null || iCharFirst > iCharLast)
			{
				// Last byte always zero.
				lstRetVal = new short[1];
				lstRetVal[0] = 0;

				return lstRetVal;
			}

			nLenStr = sBuf.Length;
			// Two characters go into each short, rounded up. For example indices 0..4 (5 chars)
			// give (4/2)+1 = 3 shorts.
			lstRetVal = new short[(iCharLast - iCharFirst) / 2 + 1];

			for (nCount = 0; nCount <= iCharLast - iCharFirst; nCount++)
			{
				// Positions past the end of the string are padded with zero bytes, so the result
				// always keeps the length requested.
				if (nCount + iCharFirst < nLenStr)
				{
					// Only the low 8 bits of each UTF-16 char are kept, so characters above 255
					// are truncated.
					nByte = Convert.ToInt16(sBuf[nCount + iCharFirst] & 255);
				}
				else
				{
					nByte = 0;
				}

				if (nCount % 2 == 0)
				{
					// If even then high order byte.
					lstRetVal[nCount / 2] = (short)(nByte << 8);
				}
				else
				{
					// If odd then low order byte.
					lstRetVal[nCount / 2] = (short)(lstRetVal[nCount / 2] | nByte);
				}
			}

			return lstRetVal;
		}

		/// <summary>
		/// Convert integer value from two short values (split into high and low parts).
		/// </summary>
		/// <param name="siHigh">High part of the integer.</param>
		/// <param name="siLow">Low part of the integer.</param>
		/// <returns>Integer build from two shorts.</returns>
		public static int ShortsToInt(short siHigh, short siLow)
		{
			byte[] bufHigh = null;
			byte[] bufLow = null;

			// Convert high part of a word.
			bufHigh = BitConverter.GetBytes(siHigh);

			if (bufHigh == null)
			{
				return 0;
			}

			// Check the buffer size.
			if (bufHigh.Length < 2)
			{
				return 0;
			}

			// Convert low part of a word.
			bufLow = BitConverter.GetBytes(siLow);

			if (bufLow == null)
			{
				return 0;
			}

			// Check the buffer size.
			if (bufLow.Length < 2)
			{
				return 0;
			}

			// The array is built little-endian, siLow bytes first. For example high 0x0001 and low
			// 0x0002 give 0x00010002 = 65538. This assumes a little-endian BitConverter.
			return BitConverter.ToInt32(new byte[] { bufLow[0], bufLow[1], bufHigh[0], bufHigh[1] }, 0);
		}

		/// <summary>
		/// Convert integer value into a float value.  Simplify the cumbersome .NET.
		/// </summary>
		/// <param name="iValue">Integer value to be converted.</param>
		///	<returns>IEEE single precision representation of the input integer value.</returns>
		public static float IntToFloat(int iValue)
		{
			byte[] bytValue;

			// Convert raw bytes.
			bytValue = BitConverter.GetBytes(iValue);

			if (bytValue == null)
			{
				return 0.0F;
			}

			// This reinterprets the bits and does not convert the number. For example 0x3F800000
			// gives 1.0f, not 1065353216.
			return BitConverter.ToSingle(bytValue, 0);
		}
		
		/// <summary>
		/// Converts a floating point string to a double using the current culture.
		/// </summary>
		/// <param name="sValue">String floating point number to convert.</param>
		/// <returns>Double value represented by the given string.</returns>
		public static double StringToFloat(string sValue)
		{
			return StringToFloat(sValue, false);
		}


		/// <summary>
		/// Covert "string float" to a "float".  If bUSFormatting is true then the
		/// string may contain '.' characters without affecting conversion against
		/// the invariant locale.
		/// </summary>
		public static double StringToFloat(string sValue, bool bUSFormatting)
		{
			IFormatProvider usNumberProvider = null;
			double dblRetVal = 0.0;

			// Set the format provider if USA formatting is used.
			if (bUSFormatting)
			{
				usNumberProvider = CultureInfo.InvariantCulture;
			}

			// Convert the provided string to double.
			double.TryParse(sValue, NumberStyles.Any, usNumberProvider, out dblRetVal);

			return dblRetVal;
		}

		/// <summary>
		/// Converts a float to an USA floating point string and returns that value.
		/// </summary>
		/// <param name="fValue">Floating point number to convert.</param>
		/// <param name="sFormat">Format to be applied to the returned string.</param>
		/// <returns></returns>
		public static string FloatToUsaNumericString(float fValue, string sFormat)
		{
			string sResult = null;

			if (sFormat == null)
			{
				// The invariant culture always writes '.' as the decimal point, whatever the
				// machine locale.
				sResult = fValue.ToString(CultureInfo.InvariantCulture);
			}
			else
			{
				sResult = fValue.ToString(sFormat, CultureInfo.InvariantCulture);
			}

			return sResult;
		} 
 

		/// <summary>
		/// Converts a double to an USA floating point string and returns that value.
		/// </summary>
		/// <param name="dValue">Double floating point number to convert.</param>
		/// <param name="sFormat">Format to be applied to the returned string.</param>
		/// <returns></returns>
		public static string FloatToUsaNumericString(double dValue, string sFormat)
		{
			string sResult = null;

			if (sFormat == null)
			{
				sResult = dValue.ToString(CultureInfo.InvariantCulture);
			}
			else
			{
				sResult = dValue.ToString(sFormat, CultureInfo.InvariantCulture);
			}

			return sResult;
		} 

		/// <summary>
		/// Converts UNIX time (integer value representing number of seconds from January 1, 1970) to .NET date.
		/// </summary>
		/// <param name="iValue">Integer value representing UNIX time.</param>
		/// <returns>DateTime value converted from UNIX time.</returns>
		public static DateTime IntToDateTime(int iValue)
		{
			// The epoch has DateTimeKind.Unspecified, so the result is not marked UTC.
			DateTime dtValue = new DateTime(1970, 1, 1);

			// Return 1.1.1970 for negative value
			if (iValue >= 0)
			{
				dtValue = dtValue.AddSeconds(Convert.ToDouble(iValue));
			}

			return dtValue;
		}

		/// <summary>
		/// Converts a date into an integer representing number of seconds from January 1, 1970.
		/// </summary>
		/// <param name="dtValue">DateTime value representing current date</param>
		/// <returns>Integer value representing DateTime value.</returns>
		public static int DateTimeToInt(DateTime dtValue)
		{
			DateTime dtStart = new DateTime(1970, 1, 1);
			int nDateAsInt = 0;

			// Check if the date is greater than start date, otherwise return 0.
			if (dtValue > dtStart)
			{
				// Get the difference between the date and the start date.
				try
				{
					// Convert.ToInt32 rounds fractional seconds. Dates after early 2038 overflow
					// int, and the catch then leaves 0.
					nDateAsInt = Convert.ToInt32(dtValue.Subtract(dtStart).TotalSeconds);
				}
				catch (Exception ex)
				{
					DiagnosticServices.Log(ex);
				}
			}

			return nDateAsInt;
		}


		/// <summary>
		/// Reverses the bytes of a short.
		/// </summary>
		/// <param name="siValue">Short to reverse.</param>
		/// <returns>Reversed bytes short.</returns>
		public static short SwapBytes(short siValue)
		{
			byte[] byBytes = null;
			byte byTmp = 0;


			byBytes = BitConverter.GetBytes(siValue);

			if (byBytes == null)
			{
				return siValue;
			}

			if (byBytes.Length < 2)
			{
				return siValue;
			}

			// Swaps the two bytes, so 0x1234 becomes 0x3412.
			byTmp = byBytes[0];
			byBytes[0] = byBytes[1];
			byBytes[1] = byTmp;


			return BitConverter.ToInt16(byBytes, 0);
		}

		/// <summary>
		/// Reverses the bytes of a integer.
		/// </summary>
		/// <param name="iValue">integer to reverse.</param>
		/// <returns>Reversed bytes integer.</returns>
		public static int SwapBytes(int iValue)
		{
			byte[] byBytes = null;
			byte byTmp = 0;


			byBytes = BitConverter.GetBytes(iValue);

			if (byBytes == null)
			{
				return iValue;
			}

			if (byBytes.Length < 4)
			{
				return iValue;
			}

			// This swaps bytes within each 16-bit half and does not reverse all four bytes. For
			// example 0x11223344 becomes 0x22114433.
			byTmp = byBytes[0];
			byBytes[0] = byBytes[1];
			byBytes[1] = byTmp;

			byTmp = byBytes[2];
			byBytes[2] = byBytes[3];
			byBytes[3] = byTmp;

			return BitConverter.ToInt32(byBytes, 0);
		}

		/// <summary>
		/// Reverses the words of an integer.
		/// </summary>
		/// <param name="iValue">integer to reverse.</param>
		/// <returns>Reversed bytes integer.</returns>
		public static int SwapWords(int iValue)
		{
			byte[] byBytes = null;
			byte byTmp = 0;


			byBytes = BitConverter.GetBytes(iValue);

			if (byBytes == null)
			{
				return iValue;
			}

			if (byBytes.Length < 4)
			{
				return iValue;
			}

			// Swaps the two 16-bit halves, so 0x11223344 becomes 0x33441122.
			byTmp = byBytes[0];
			byBytes[0] = byBytes[2];
			byBytes[2] = byTmp;

			byTmp = byBytes[1];
			byBytes[1] = byBytes[3];
			byBytes[3] = byTmp;

			return BitConverter.ToInt32(byBytes, 0);
		}

		/// <summary>
		/// Shift bits right in integer exluding sign.
		/// </summary>
		/// <param name="siValue">Value to shift.</param>
		/// <param name="iBits">Number of shifts.</param>
		/// <returns>Shifted value.</returns>
		public static short ShiftRightInt(short siValue, int iBits)
		{
			if (iBits <= 0)
			{
				return siValue;
			}

			if (iBits >= 16)
			{
				return 0;
			}

			// >> binds tighter than &, so the mask is 0x7FFF >> (iBits-1), which clears the
			// sign-extended bits. For example 0x8000 >> 1 gives 0x4000.
			return (short)((siValue >> iBits) & 0x7FFF >> (iBits - 1));
		}


		/// <summary>
		/// Shift bits right in integer exluding sign.
		/// </summary>
		/// <param name="iValue">Value to shift.</param>
		/// <param name="iBits">Number of shifts.</param>
		/// <returns>Shifted value.</returns>
		public static int ShiftRightInt(int iValue, int iBits)
		{
			if (iBits <= 0)
			{
				return iValue;
			}

			if (iBits >= 32)
			{
				return 0;
			}

			// The same masking as the short overload. For example -1 >> 4 gives 0x0FFFFFFF.
			return (iValue >> iBits) & 0x7FFFFFFF >> (iBits - 1);
		}

		/// <summary>
		/// Convert an integer value to a short array.
		/// </summary>
		/// <param name="iValue"></param>
		/// <returns>A short array.</returns>
		public static short[] IntToShorts(int iValue)
		{
			// Prepare shorts array to store converted result.
			short[] siaValue = new short[2];

			// Convert input value 
			byte[] buffValue = BitConverter.GetBytes(iValue);
			// On a little-endian host, slot 0 holds the low word and slot 1 the high word, which
			// is the reverse of the ShortsToInt argument order.
			if (null != buffValue && 4 == buffValue.Length) // Successful conversion
			{
				// Be aware of step length after each conversion is 2 as we pass by short!
				siaValue[0] = System.BitConverter.ToInt16(buffValue, 0);
				siaValue[1] = System.BitConverter.ToInt16(buffValue, 2);
			}
			// If the conversion fails, the result is {0, 0}.
			return siaValue;
		}

		/// <summary>
		/// Convert a short to binary representation, which is 16 characters long: string of 1s and 0s.
		/// </summary>
		/// <param name="siValue">Value to convert.</param>
		/// <returns>Returns 16 characters long string of 1s and 0s (including leading 0s).</returns>
		public static string IntToBinaryStr(short siValue)
		{
			// Bits are built LSB first, and each later bit is inserted at the front, so the MSB
			// ends up leftmost. For example 5 gives "0000000000000101".
			StringBuilder sbResStr = new StringBuilder("");

			if (0x0001 == (siValue & 0x0001)) // Insert 1 otherwise 0.
			{
				sbResStr.Append('1'); // Add LSB bit.
			}
			else
			{
				sbResStr.Append('0'); // Add LSB bit.
			}

			// Process remaining bits, inserting each in front of the result.
			for (int ii = 1; ii < 16; ii++)
			{
				// The sign-free shift makes the loop give exactly 16 correct digits for negative
				// values as well.
				siValue = ShiftRightInt(siValue, 1); // Shift to the next bit.

				if (0x0001 == (siValue & 0x0001)) // Check the first bit.
				{
					sbResStr.Insert(0, '1');
				}
				else
				{
					sbResStr.Insert(0, '0');
				}
			}

			return sbResStr.ToString();
		}
	}
}
