/*
 * Describes what a clean-room standard supplies: option lists for airflow, class, room status and
 * area units, numeric limits for sample time, room area, cycles and sample locations, and the
 * operations that reset recipe and sample data or validate settings. Validation messages are kept
 * per ValidationRules value.
 */
using QuaveTix.Helpers;

using System.Collections.Generic;


namespace QuaveTix.CleanRoomStandards
{
	public interface ICleanRoomStandard
	{
		IEnumerable<string> GetAirflowStatusOptions { get; }
		string[]            GetAllowedFlowUnits     { get; }
		string              GetClassLabel           { get; }
		IEnumerable<string> GetClassOptions         { get; }
		IEnumerable<string> GetRoomAreaUnitsOptions { get; }
		int                 MaxSampleTime           { get; }
		double              MaxRoomArea             { get; }
		double              MinRoomArea             { get; }
		int                 MinCycles               { get; }
		int                 DefaultCycles           { get; }
		int                 MinSampleLocations      { get; }
		IEnumerable<string> RoomStatusOptions       { get; }

		/// <summary>
		/// The key is a ValidationRules value, so each rule holds at most one error message and one
		/// warning message.
		/// </summary>
		Dictionary<ValidationRules, string> ValidationErrors   { get; }
		Dictionary<ValidationRules, string> ValidationWarnings { get; }

		/// <summary>
		/// The result is nullable, so callers must handle the case where no number comes back.
		/// </summary>
		double? GetAlarmLimit(string channelSize);

		void ResetRecipe();
		void ResetSample();
		void Validate();
		
#pragma warning disable IDE0060
		void ValidateSampleSettings();
#pragma warning restore IDE0060

		#region V3 Standard
		int MinSampleTime { get; }
		bool ChannelLimitsLocked { get; }
		string CertTargetLimit { get; }
		#endregion
	}
}
