/*
 * Checks the core Math class, which is separate from System.Math (spelled out in full where PI is
 * needed). The tests cover rounding to whole numbers, to decimal places, to increments and to
 * significant digits, the particle-mass formula, and the Ticks millisecond counter across the wrap
 * of its int value.
 */
using System;
using Xunit;

namespace DortaTra.Core.Tests
{
   public class MathTicksTests
   {
      [Fact]
      public void RoundingHalvesGoAwayFromZeroAndIncrementsSnap()
      {
         // Halves go away from zero, unlike System.Math.Round's default of rounding halves to
         // even.
         Assert.Equal(3.0, Math.Round(2.5));
         Assert.Equal(-2.0, Math.Round(-1.5));
         Assert.Equal(1.13, Math.RoundToDecimalPlace(1.125, 2), 10);
         Assert.Equal(-1.13, Math.RoundToDecimalPlace(-1.125, 2), 10);
         // 5.1 / 0.25 = 20.4 rounds to 20, giving 5.0; 5.01 / 0.25 = 20.04 goes up to 21, giving
         // 5.25; 5.24 / 0.25 = 20.96 goes down to 20, giving 5.0.
         Assert.Equal(5.0, Math.RoundToIncrement(5.1, 0.25));
         Assert.Equal(5.25, Math.RoundUpToIncrement(5.01, 0.25));
         Assert.Equal(5.0, Math.RoundDownToIncrement(5.24, 0.25));
         // A non-positive increment leaves the value as it is.
         Assert.Equal(5.01, Math.RoundUpToIncrement(5.01, 0));
      }

      [Fact]
      public void SignificantDigitsWorkOnBothSidesOfTheDecimalPoint()
      {
         // Five significant digits of 123456789 keep 12345, round on the 6 to 12346, and restore
         // the magnitude to 123460000.
         Assert.Equal(123460000.0, Math.RoundSignificantDigits(123456789.0, 5), 0);
         Assert.Equal(0.00123, Math.RoundSignificantDigits(0.00123456, 3), 10);
         Assert.Equal(-120.0, Math.RoundSignificantDigits(-123.456, 2), 10);
         Assert.Equal(0.0, Math.RoundSignificantDigits(0.0, 3));
         // Zero significant digits gives 0.
         Assert.Equal(0.0, Math.RoundSignificantDigits(42.0, 0));
      }

      [Fact]
      public void ParticleMassUsesTheMeanSizeOnlyWhenAnUpperChannelIsGiven()
      {
         // A 1 um sphere of density 2.5 g/cm3: pi/6 * 1e-18 m3 * 2.5e6 g/m3 = 1.309e-12 g.
         double mass = Math.CalcParticleMass(1.0, 0.0);

         Assert.Equal(2.5e12 * System.Math.PI / 6 * 1e-18, mass, 15);
         // With an upper channel size, the mean of 0.5 and 1.5, which is 1.0, is used, so the mass
         // matches the 1.0 um one.
         Assert.Equal(mass, Math.CalcParticleMass(0.5, 1.5), 15);
         // Mass grows with the cube of the diameter: 2^3 = 8.
         Assert.Equal(mass * 8, Math.CalcParticleMass(2.0, 0.0), 15);
         // The third argument is the density; 5.0 is twice the 2.5 used by default, so the mass
         // doubles.
         Assert.Equal(mass * 2, Math.CalcParticleMass(1.0, 0.0, 5.0), 15);
      }

      [Fact]
      public void TicksOrderAndDifferenceSurviveTheTickCountWrap()
      {
         Ticks now = Ticks.Now;
         // The offset places beforeWrap at int.MaxValue - 10; unchecked keeps the subtraction from
         // throwing when the current count is negative.
         Ticks beforeWrap = now.AddMilliseconds(unchecked(int.MaxValue - now.ToInteger - 10));
         // Adding 100 ms passes int.MaxValue, so the raw value wraps to a negative number.
         Ticks afterWrap = beforeWrap.AddMilliseconds(100);

         Assert.Equal(int.MaxValue - 10, beforeWrap.ToInteger);
         Assert.True(afterWrap.ToInteger < 0);
         // Comparison and difference still treat the wrapped value as 100 ms later, not as far
         // earlier.
         Assert.Equal(1, afterWrap.CompareTo(beforeWrap));
         Assert.Equal(-1, beforeWrap.CompareTo(afterWrap));
         Assert.Equal(100, afterWrap.Subtract(beforeWrap));
         Assert.Equal(0, beforeWrap.AddSeconds(60).CompareTo(beforeWrap.AddMinutes(1)));
         // The copy constructor gives a value that is equal to the one it copies.
         Assert.True(Ticks.Equals((object)afterWrap, (object)new Ticks(afterWrap)));
      }
   }
}
