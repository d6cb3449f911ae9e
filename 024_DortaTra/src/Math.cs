/*
 * Numeric helpers built on one Round that sends halves away from zero. They cover rounding to an
 * increment by scaling, decimal-place and significant-digit rounding, and a particle mass formula,
 * plus thin wrappers for several System.Math members.
 */
using System;

public class Math
{
   private Math()
   {}

   //Round
   //Rounds a real number to the nearest whole number; i.e. 1.5 -> 2.0, -1.5 -> -2.0
   public static double Round (double dValue)
   {
      // Halves round away from zero: 2.5 gives 3 and -2.5 gives -3.
      if (dValue >= 0)
         dValue = System.Math.Floor(dValue + 0.5);
      else
         dValue = System.Math.Ceiling(dValue - 0.5);
      return dValue;
   }


   //RoundToIncrement
   //Rounds to the nearest increment value given; i.e. RoundToIncrement(5.00, 0.25) -> 5.00
   public static double RoundToIncrement (double dValue, double dIncrement)
   {
      // A zero or negative increment returns the value unrounded. Otherwise, 5.13 with 0.25 gives
      // 20.52, which rounds to 21, and times 0.25 gives 5.25.
      if (dIncrement <= 0)
         return dValue;

      return Round(dValue / dIncrement) * dIncrement;
   }


   //RoundToDecimalPlace
   //Rounds by decimal place; i.e. RoundToDecimalPlace(1.555555, 5) -> 1.55555
   public static double RoundToDecimalPlace (double dValue, int iDecimalPlaces)
   {
      double s = 0; //scaling factor
      // Format of Math.Pow(base, exponent)
      s = System.Math.Pow(10, iDecimalPlaces);
      // Negative places round to the left of the point: 1234 with -2 scales by 0.01 to 12.34,
      // rounds to 12, and divides back to 1200.
      dValue = Round(dValue * s);
      if (s != 0)
         dValue /= s;
      return dValue;
   }

   //RoundSignificantDigits
   //Rounds by significant digits; i.e. RoundSignificantDigits(123456789.0, 5) -> 123460000.0
   public static double RoundSignificantDigits (double dValue, int iDigits)
   {
      double s= 0; //scaling factor
      if (dValue == 0 || iDigits <= 0)
         return 0;

      // The place count comes from the magnitude: 0.0012345 with 2 digits gives floor(log10) = -3,
      // and minus 1 gives -4. That means rounding to 4 places, which yields 0.0012.
      s = RoundDown (System.Math.Log10(System.Math.Abs(dValue)));
      s -= (iDigits - 1);
      return RoundToDecimalPlace (dValue, Convert.ToInt32(-s));
   }

   //RoundUp
   public static double RoundUp (double dValue)
   {
      return System.Math.Ceiling (dValue);
   }


   //RoundUpToIncrement
   //i.e. RoundUpToIncrement(5.01, 0.25) -> 5.25
   public static double RoundUpToIncrement (double dValue, double dIncrement)
   {
      if (dIncrement <= 0)
         return dValue;

      // This rounds toward positive infinity, so -5.01 with 0.25 gives -20.04, then -20, then
      // -5.00.
      return RoundUp(dValue/dIncrement) * dIncrement;
   }


   //RoundDown
   public static double RoundDown (double dValue)
   {
      return System.Math.Floor (dValue);
   }


   //RoundDownToIncrement
   //i.e. RoundDownToIncrement(5.24, 0.25) -> 5.00
   public static double RoundDownToIncrement (double dValue, double dIncrement)
   {
      if (dIncrement <= 0)
         return dValue;

      // This rounds toward negative infinity, so -5.01 with 0.25 gives -20.04, then -21, then
      // -5.25.
      return RoundDown(dValue/dIncrement) * dIncrement;
   }


   //CalcParticleMass
   public static double CalcParticleMass (double chan1, double chan2, double particleDensity = 2.5)
   {
      // The condition passed to Eval.IIf chooses between the mean of both channels, when chan2
      // exceeds double.Epsilon, and chan1 alone.
      double m = DortaTra.Core.Eval.IIf(chan2 > double.Epsilon, (chan1 + chan2) / 2, chan1);

      // m is scaled by 1e-6 and cubed, then multiplied by a fixed coefficient, by density and by
      // 1e12. For chan1 = chan2 = 1 with density 2.5, the result is about 1.309e-6.
      double dEquivalentVolume = 0.5235987755982988 * System.Math.Pow(m * 0.000001, 3);
      return particleDensity * 1000000000000 * dEquivalentVolume;
   }


   //System.Math members that callers reach through this class, since it hides System.Math
   public static double Abs (double dValue) { return System.Math.Abs(dValue); }
   public static double Ceiling (double dValue) { return System.Math.Ceiling(dValue); }
   public static double Sqrt (double dValue) { return System.Math.Sqrt(dValue); }
   public static int Max (int iValue1, int iValue2) { return System.Math.Max(iValue1, iValue2); }
   public static float Max (float fValue1, float fValue2) { return System.Math.Max(fValue1, fValue2); }
   public static double Max (double dValue1, double dValue2) { return System.Math.Max(dValue1, dValue2); }
   public static int Min (int iValue1, int iValue2) { return System.Math.Min(iValue1, iValue2); }
   public static float Min (float fValue1, float fValue2) { return System.Math.Min(fValue1, fValue2); }
   public static double Min (double dValue1, double dValue2) { return System.Math.Min(dValue1, dValue2); }
}
