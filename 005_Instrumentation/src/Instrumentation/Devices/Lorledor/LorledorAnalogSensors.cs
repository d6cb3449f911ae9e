/*
 * Defines the four Lorledor 4–20 mA analog sensors as public static AnalogSensorInfo fields, then
 * gathers them by reflection into a private array. Collection exposes that array, and
 * AnalogSensors.GetByType searches it by type string. Any new public static AnalogSensorInfo field
 * joins the collection without further code.
 */
using System;
using System.Collections;
using System.Reflection;

using DortaTra.Core;
using DortaTra.DataStructures.DataSets;

namespace Instrumentation.Devices.Lorledor
{
	public class LorledorAnalogSensors
	{
		#region Fields
		public static readonly AnalogSensorInfo Temperature;

		public static readonly AnalogSensorInfo RelativeHumidity;

		public static readonly AnalogSensorInfo AirVelocity;

		public static readonly AnalogSensorInfo DiffPressure;

		private static AnalogSensorInfo[] s_arrSensors;
		#endregion

		#region Properites
		public static ICollection Collection
		{
			get
			{
				return s_arrSensors;
			}
		}
		#endregion

		static LorledorAnalogSensors()
		{
			// Each sensor maps 4–20 mA linearly onto its data range. For Temperature, AnalogToData
			// on 12 mA uses slope 150/16 = 9.375 and offset −37.5, giving 112.5 − 37.5 = 75 °F.
			Temperature        = new AnalogSensorInfo(Strings.AnalogSensorLorledorTemperature       , "LorledorTemperature"      , 4.0, 20.0, UnitTypes.Milliamps, 0.0  , 150.0, UnitTypes.Fahrenheit, DataTypes.Temperature     );
			RelativeHumidity   = new AnalogSensorInfo(Strings.AnalogSensorLorledorRelativeHumidity  , "LorledorRelativeHumidity" , 4.0, 20.0, UnitTypes.Milliamps, 0.0  , 100.0, UnitTypes.Percent   , DataTypes.RelativeHumidity);
			AirVelocity        = new AnalogSensorInfo(Strings.AnalogSensorLorledorAirVelocity       , "LorledorAirVelocity"      , 4.0, 20.0, UnitTypes.Milliamps, 0.0  , 200.0, UnitTypes.FeetPerMinute, DataTypes.AirVelocity    );
			DiffPressure       = new AnalogSensorInfo(Strings.AnalogSensorLorledorDiffPressure      , "LorledorDiffPressure"     , 4.0, 20.0, UnitTypes.Milliamps, 0.0  ,   0.5, UnitTypes.InchesH2O   , DataTypes.DiffPressure    );

			ArrayList arrSensors = new ArrayList();
			// This must run after the assignments above, because GetValue reads the fields'
			// current values. GetFields with no arguments returns public fields only, in no
			// guaranteed order.
			FieldInfo[] arrFields = typeof(LorledorAnalogSensors).GetFields();
			foreach(FieldInfo fieldI in arrFields) {
				if (fieldI != null && fieldI.FieldType.Equals(typeof(AnalogSensorInfo)) && !(fieldI.FieldType.IsArray)) {
					arrSensors.Add(fieldI.GetValue(null));
				}
			}
			s_arrSensors = new AnalogSensorInfo[arrSensors.Count];
			arrSensors.CopyTo(s_arrSensors);
		}

		private LorledorAnalogSensors()
		{
		}
	}
}
