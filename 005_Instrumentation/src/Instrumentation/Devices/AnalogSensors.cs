using System.Collections;

namespace Instrumentation.Devices
{
	/// <summary>
	///  Description of static AnalogSensors.
	/// </summary>
	public class AnalogSensors
	{
		/// <summary>
		///  Enumerates all the analog sensors known to the command set.
		/// </summary>
		public static ICollection Collection
		{
			get
			{
				// Only the Lorledor sensor set is enumerated here.
				return Lorledor.LorledorAnalogSensors.Collection;
			}
		}

		/// <summary>
		///  Given a sensor type, returns the corresponding sensor information.
		/// </summary>
		public static AnalogSensorInfo GetByType(string sSensorType)
		{
			// Null or empty types never match, even a sensor whose Type was stored as empty.
			if (sSensorType == null || sSensorType.Length <= 0) {
				return null;
			}

			// The first sensor whose Type matches exactly, case-sensitive, wins; duplicates after
			// it are unreachable.
			foreach(AnalogSensorInfo analogSensor in Collection)
			{
				if (analogSensor != null && sSensorType.Equals(analogSensor.Type)) {
					return analogSensor;
				}
			}
			return null;
		}

		private AnalogSensors()
		{
		}

		static AnalogSensors()
		{
		}
	}
}
