/*
 * Collects instrument properties from the ApexZ driver into a dictionary keyed by fixed display
 * names, covering only the groups implied by the caller's settings. The settings list is first
 * turned into group names, and each group runs one or two driver queries whose fields are copied
 * into the dictionary. A group whose query returns null adds no keys, so the result may be partial
 * or empty.
 */
using LORLEDOR.Communication.Socket.Interfaces;
using System;
using System.Collections.Generic;
using static ApexZDriver.Communication.Concretes.ApexZAPI_v101;

namespace LORLEDOR.Communication.Socket.Concretes
{
    public partial class ApexZDriverTranslator_v101 : IApexZDriverTranslator, IDisposable
    {
        #region interface methods
        /// <summary>
        /// Builds a new dictionary on each call. Values are stored as Object with whatever type the
        /// driver returned, so callers must cast them by key.
        /// </summary>
        public virtual Dictionary<string, Object> GetProperties(IList<string> settings)
        {
            var properties = new Dictionary<string, Object>();

            // The switch has no default case, so any group value not handled below is skipped
            // silently.
            var groups = GetGroupNames(settings);

            // Each group must occur at most once in groups. Dictionary.Add throws
            // ArgumentException on a repeated key, so a second pass over the same group would
            // abort the whole call.
            foreach (var group in groups)
                switch (group)
                {
                    case GroupName.Calibration:
                        var calibration = ApexZDriver.GetCalibration();
                        // A null calibration adds none of these keys rather than adding null
                        // values, so callers should check with ContainsKey or TryGetValue.
                        if (calibration != null)
                        {
                            properties.Add("Model Name", calibration.InstrumentParam.Model);
                            properties.Add("Product Name", calibration.InstrumentParam.Type);
                            properties.Add("Calibration Due Date", calibration.DueAt);
                            properties.Add("Calibration Date", calibration.CalAt);
                            properties.Add("Serial Number", calibration.InstrumentParam.SerialNumber);
                            properties.Add("Sensor Number", calibration.InstrumentParam.SensorNumber);
                            properties.Add("Flow Rate", calibration.FlowParam.FlowRate);
                            properties.Add("Flow Unit", calibration.FlowParam.FlowRateUnits);
                            properties.Add("Channel Labels", calibration.ChannelParam.ChannelLabels);
                            properties.Add("Channel Thresholds", calibration.ChannelParam.ChannelThreshold);
                            properties.Add("Pwd Channel", calibration.ChannelParam.PwdChannel);
                            properties.Add("Pwd Enable", calibration.ChannelParam.PwdEnable);
                            properties.Add("Pwd Value", calibration.ChannelParam.PwdValue);
                        }
                        break;

                    case GroupName.CurrentSettings:
                        var currentSettings = ApexZDriver.GetCurrentSettings();
                        // Location Number is read from CurrentLocation and the other values from
                        // CurrentRecipe. They are read only when the settings object itself is
                        // non-null.
                        if (currentSettings != null)
                        {
                            properties.Add("Sample Time", currentSettings.CurrentRecipe.sampleParam.sampleTime);
                            properties.Add("Initial Delay", currentSettings.CurrentRecipe.sampleParam.sampleDelay);
                            properties.Add("Hold Time", currentSettings.CurrentRecipe.sampleParam.sampleHold);
                            properties.Add("Sample Cycle", currentSettings.CurrentRecipe.sampleParam.sampleCycles);
                            properties.Add("Sample Mode", currentSettings.CurrentRecipe.sampleParam.sampleMode);
                            properties.Add("Location Number", currentSettings.CurrentLocation.locationNumber);
                            properties.Add("Channel Max", currentSettings.CurrentRecipe.particleParam.channelMax);
                            properties.Add("Channel Enables", currentSettings.CurrentRecipe.particleParam.channelEnable);
                            properties.Add("Channel Alarm High Enables", currentSettings.CurrentRecipe.particleParam.alarmHighEnable);
                            // Only the four threshold arrays pass through GetThresholds. The
                            // matching enable flags and other recipe fields are stored as the
                            // driver returns them.
                            properties.Add("Channel Alarm High Thresholds", GetThresholds(currentSettings.CurrentRecipe.particleParam.alarmHighThreshold));
                            properties.Add("Channel Alarm Low Enables", currentSettings.CurrentRecipe.particleParam.alarmLowEnable);
                            properties.Add("Channel Alarm Low Thresholds", GetThresholds(currentSettings.CurrentRecipe.particleParam.alarmLowThreshold));
                            properties.Add("Channel Warning High Enables", currentSettings.CurrentRecipe.particleParam.warningHighEnable);
                            properties.Add("Channel Warning High Thresholds", GetThresholds(currentSettings.CurrentRecipe.particleParam.warningHighThreshold));
                            properties.Add("Channel Warning Low Enables", currentSettings.CurrentRecipe.particleParam.warningLowEnable);
                            properties.Add("Channel Warning Low Thresholds", GetThresholds(currentSettings.CurrentRecipe.particleParam.warningLowThreshold));
                        }
                        break;

                    case GroupName.Status:
                        // Discovery info is fetched whether or not status is available, but it is
                        // only used inside the status check below.
                        var discoveryInfo = ApexZDriver.GetAutoDiscoverResponse();
                        var status = ApexZDriver.GetStatus();
                        // If status is null, all four keys are omitted, including Users Enabled,
                        // even when discovery info is available.
                        if (status != null)
                        {
                            properties.Add("Firmware Version", status.linuxStatus.firmware.main);
                            properties.Add("Clock", status.time);
                            properties.Add("Running State", status.runningState);
                            // This value is false when the discovery response or its CurrentStatus
                            // is null, so a missing discovery reply does not keep the other status
                            // keys out.
                            properties.Add("Users Enabled", discoveryInfo?.CurrentStatus?.UsersEnabled ?? false);
                        }
                        break;

                    case GroupName.DataRecord:
                        // Unlike the other groups, there is no null check here, so the count is
                        // always added when this group is requested.
                        var recordCount = ApexZDriver.GetDataRecordsCount();
                        properties.Add("Record Count", recordCount);
                        break;
                }
            // The dictionary is empty when no requested group matched a case or every matched
            // query returned null.
            return properties;
        }
        #endregion
    }
}
