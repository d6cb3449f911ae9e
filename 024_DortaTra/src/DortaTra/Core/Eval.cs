using System;

namespace DortaTra.Core
{
	/// <summary>
	/// Standalone functions for qbs compatibility.
	/// </summary>
	public class Eval
	{
		/// <summary>
		/// Static-only helper; the private constructor blocks instances.
		/// </summary>
		private Eval()
		{
		}

		/// <summary>
		/// Inline if function.
		/// </summary>
		public static bool IIf(bool bExpression, bool bTruePart, bool bFalsePart)
		{
			if (bExpression)
			{
				return bTruePart;
			}
			else
			{
				return bFalsePart;
			}
		}

		/// <summary>
		/// Inline if function.
		/// </summary>
		public static byte IIf(bool bExpression, byte byTruePart, byte byFalsePart)
		{
			if (bExpression)
			{
				return byTruePart;
			}
			else
			{
				return byFalsePart;
			}
		}


		/// <summary>
		/// Inline if function.
		/// </summary>
		public static short IIf(bool bExpression, short siTruePart, short siFalsePart)
		{
			if (bExpression)
			{
				return siTruePart;
			}
			else
			{
				return siFalsePart;
			}
		}

		/// <summary>
		/// Inline if function.
		/// </summary>
		public static int IIf(bool bExpression, int iTruePart, int iFalsePart)
		{
			if (bExpression)
			{
				return iTruePart;
			}
			else
			{
				return iFalsePart;
			}
		}

		/// <summary>
		/// Inline if function.
		/// </summary>
		public static long IIf(bool bExpression, long lTruePart, long lFalsePart)
		{
			if (bExpression)
			{
				return lTruePart;
			}
			else
			{
				return lFalsePart;
			}
		}

		/// <summary>
		/// Inline if function.
		/// </summary>
		public static float IIf(bool bExpression, float fTruePart, float fFalsePart)
		{
			if (bExpression)
			{
				return fTruePart;
			}
			else
			{
				return fFalsePart;
			}
		}

		/// <summary>
		/// Inline if function.
		/// </summary>
		public static double IIf(bool bExpression, double dTruePart, double dFalsePart)
		{
			if (bExpression)
			{
				return dTruePart;
			}
			else
			{
				return dFalsePart;
			}
		}

		/// <summary>
		/// Inline if function.
		/// </summary>
		public static DateTime IIf(bool bExpression, DateTime dtTruePart, DateTime dtFalsePart)
		{
			if (bExpression)
			{
				return dtTruePart;
			}
			else
			{
				return dtFalsePart;
			}
		}

		/// <summary>
		/// Inline if function.
		/// </summary>
		public static string IIf(bool bExpression, string sTruePart, string sFalsePart)
		{
			if (bExpression)
			{
				return sTruePart;
			}
			else
			{
				return sFalsePart;
			}
		}

		/// <summary>
		/// Inline if function.
		/// </summary>
		public static char IIf(bool bExpression, char chTruePart, char chFalsePart)
		{
			if (bExpression)
			{
				return chTruePart;
			}
			else
			{
				return chFalsePart;
			}
		}
	}
}
