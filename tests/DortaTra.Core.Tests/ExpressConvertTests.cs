/*
 * Checks ExpressConvert's packing between strings, 16-bit words and ints, its byte and word swaps,
 * its unsigned shifts and its Unix-time conversion. Each test feeds known values and, where a
 * reverse conversion exists, converts back to confirm the round trip.
 */
using System;
using DortaTra.Core;
using Xunit;

namespace DortaTra.Core.Tests
{
   public class ExpressConvertTests
   {
      [Fact]
      public void StringsPackTwoCharactersPerShortAndRoundTrip()
      {
         // "ABC" gives 0x4142 for 'A' and 'B' and 0x4300 for 'C' with its padding byte; a length
         // of 5 characters yields three shorts, so the third is 0.
         short[] arr = ExpressConvert.StrToShorts("ABC", 0, 5);

         // High byte first, an odd length padded with a zero byte, requested length kept.
         Assert.Equal(new short[] { 0x4142, 0x4300, 0 }, arr);
         Assert.Equal("ABC", ExpressConvert.ShortsToStr(arr, 0, 10));
         // Characters above 127 fill the sign bit and must still come back unchanged.
         Assert.Equal("\u00C8\u00E9", ExpressConvert.ShortsToStr(ExpressConvert.StrToShorts("\u00C8\u00E9", 0, 1), 0, 0));
         // A null string gives a single zero short.
         Assert.Equal(new short[] { 0 }, ExpressConvert.StrToShorts(null, 0, 3));
         // Reading from index 2, which holds 0, gives an empty string.
         Assert.Equal(string.Empty, ExpressConvert.ShortsToStr(arr, 2, 1));
      }

      [Fact]
      public void ShortsToIntTakesHighWordFirstAndLowWordUnsigned()
      {
         // The high word counts 65536 each: 1 * 65536 + 2 = 65538.
         Assert.Equal(65538, ExpressConvert.ShortsToInt(1, 2));
         // The low word -1 is read as 0xFFFF, so the result is 0x00010000 + 0xFFFF = 0x0001FFFF.
         Assert.Equal(0x0001FFFF, ExpressConvert.ShortsToInt(1, -1));
         Assert.Equal(-1, ExpressConvert.ShortsToInt(-1, -1));
         short[] words = ExpressConvert.IntToShorts(0x12345678);
         // IntToShorts puts the low word at index 0 and the high word at index 1, so the words are
         // passed in swapped order.
         Assert.Equal(0x12345678, ExpressConvert.ShortsToInt(words[1], words[0]));
      }

      [Fact]
      public void SwapsExchangeBytesWithinWordsAndWordsWithinInts()
      {
         Assert.Equal((short)0x3412, ExpressConvert.SwapBytes((short)0x1234));
         Assert.Equal(0x22114433, ExpressConvert.SwapBytes(0x11223344));
         Assert.Equal(0x33441122, ExpressConvert.SwapWords(0x11223344));
         // The shift is logical: 0x8000 shifted right by one gives 0x4000, not the sign-filled
         // 0xC000.
         Assert.Equal((short)0x4000, ExpressConvert.ShiftRightInt(unchecked((short)0x8000), 1));
         Assert.Equal(0x0FFFFFFF, ExpressConvert.ShiftRightInt(-1, 4));
         // Sixteen digits, most significant bit first, with leading bits kept.
         Assert.Equal("1000000000000101", ExpressConvert.IntToBinaryStr(unchecked((short)0x8005)));
      }

      [Fact]
      public void UnixTimeConvertsBothWaysAndClampsBeforeTheEpoch()
      {
         DateTime dt = new DateTime(2020, 2, 29, 12, 30, 15);

         // 2020-02-29 00:00 is 1582934400 seconds after 1970-01-01, and 12:30:15 adds 45015,
         // giving 1582979415; no time-zone shift is applied in either direction.
         Assert.Equal(1582979415, ExpressConvert.DateTimeToInt(dt));
         Assert.Equal(dt, ExpressConvert.IntToDateTime(1582979415));
         // Negative seconds clamp to the epoch, and dates before it give 0.
         Assert.Equal(new DateTime(1970, 1, 1), ExpressConvert.IntToDateTime(-5));
         Assert.Equal(0, ExpressConvert.DateTimeToInt(new DateTime(1969, 12, 31)));
         // Past early 2038 the seconds no longer fit an int: 0, not an exception.
         Assert.Equal(0, ExpressConvert.DateTimeToInt(new DateTime(2040, 1, 1)));
      }
   }
}
