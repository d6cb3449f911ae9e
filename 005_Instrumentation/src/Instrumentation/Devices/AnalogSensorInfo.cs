using System ;

using DortaTra.DataStructures.DataSets ;

namespace Instrumentation.Devices
{
	/// <summary>
	///  Description of AnalogSensorInfo.
	/// </summary>
	public class AnalogSensorInfo
	{
		/// <summary>
		///  Constructs a new AnalogSensorInfo object with the specified name.
		/// </summary>
		/// <param name="sName">name of the sensor</param>
		/// <param name="dAnalogMin">minimum analog output for the sensor</param>
		/// <param name="dAnalogMax">maximum analog output for the sensor</param>
		public AnalogSensorInfo(string sName, string sType, double dAnalogMin, double dAnalogMax, Units unitsAnalog, double dDataMin, double dDataMax, Units unitsData, DataType typeData)
		{
			// A null type is stored as empty so Type never returns null and equality checks
			// against it are safe to call.
			if (sType == null) {
				sType = string.Empty;
			}

			m_sName      = sName;
			m_sType      = sType;
			m_dAnalogMin = dAnalogMin;
			m_dAnalogMax = dAnalogMax;
			m_unitsAnalog    = unitsAnalog;
			m_dDataMin   = dDataMin;
			m_dDataMax   = dDataMax;
			m_unitsData      = unitsData;
			m_typeData       = typeData;
		}

		/// <summary>
		///  Returns a string that represents the current object (name).
		/// </summary>
		public override string ToString()
		{
			return m_sName;
		}

		public string Type
		{
			get
			{
				return m_sType;
			}
		}

		public double AnalogMin
		{
			get
			{
				return m_dAnalogMin;
			}
		}

		public double AnalogMax
		{
			get
			{
				return m_dAnalogMax;
			}
		}

		public Units AnalogUnits
		{
			get
			{
				return m_unitsAnalog;
			}
		}

		public double DataMin
		{
			get
			{
				return m_dDataMin;
			}
		}
		public double DataMax
		{
			get
			{
				return m_dDataMax;
			}
		}

		public Units DataUnits
		{
			get
			{
				return m_unitsData;
			}
		}

		public DataType DataType
		{
			get
			{
				return m_typeData;
			}
		}

		/// <summary>
		/// Maps the analog range linearly onto the data range and clamps the result to it. For a
		/// 4-20 mA sensor over 0-150: slope is 150/16 = 9.375, offset is -37.5, so 12 mA gives 75.
		/// </summary>
		public double AnalogToData(double dAnalog)
		{
			double x = m_dAnalogMax - m_dAnalogMin;
			// A zero-width analog range would divide by zero, so it yields 0.0 rather than a value
			// inside the data range.
			if (x == 0.0)
				return 0.0;

			var dSlope = (m_dDataMax - m_dDataMin)/x;
			var dOffset = m_dDataMin - m_dAnalogMin*dSlope;
			x = dSlope*dAnalog + dOffset;

			// Clamping assumes DataMin is not above DataMax; a below-range reading such as 2 mA
			// returns DataMin.
			if (x > m_dDataMax)
			{
				x = m_dDataMax;
			}
			else
			{
				if (x < m_dDataMin)
				{
					x = m_dDataMin;
				}
			}

			return x;
		}

		private string m_sName;
		private string m_sType;
		private double m_dAnalogMin;
		private double m_dAnalogMax;
		private Units m_unitsAnalog;
		private double m_dDataMin;
		private double m_dDataMax;
		private DataType m_typeData;
		private Units m_unitsData;
	}
}
