/*
 * Adapts the 1.x translator to the 2.0 driver for reading settings, fetching historic samples,
 * resetting a location to the default preset and writing sample and location settings. Reads of
 * current-settings names come from the active certification, or from the active preset if there is
 * none. SetProperties sorts incoming settings into sample and location groups and sends each group
 * through SetGroupProperty. Sample changes start from the default template preset and are written
 * with UpdatePreset and then UpdateCurrentSettings, which clears any certification, recipe and
 * batch. A location is checked against the device's location list before it is changed.
 */
using ApexZDriver.Communication.Concretes;
using ApexZDriver.v101.Concretes;
using ApexZDriver.v200;
using ApexZDriver.v200.Concretes;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;
using System;
using System.Collections.Generic;
using System.Linq;
using CurrentSettings = ApexZDriver.v200.Concretes.CurrentSettings;
using Location = ApexZDriver.v200.Concretes.Location;
using SimplifiedSample = ApexZDriver.v200.Concretes.SimplifiedSample;

namespace LORLEDOR.Communication.Socket.Concretes
{
    public partial class ApexZDriverTranslator_v200 : ApexZDriverTranslator_v101
    {
        /// <summary>
        /// From 2.0 on the sampling, channel and alarm parameters are those of the current preset (or
        /// certification), not of a recipe, so the current-settings names are read from there; the
        /// other groups are read as for 1.x.
        /// </summary>
        public override Dictionary<string, object> GetProperties(IList<string> settings)
        {
            // Each name is tested on its own through GetGroupNames, and the matches are removed
            // from the base call, so the base lookup only handles the other groups.
            var currentNames = settings.Where(setting => GetGroupNames(new[] { setting }).Contains(GroupName.CurrentSettings)).ToList();
            var properties = base.GetProperties(settings.Except(currentNames).ToList());
            // When no current-settings name was asked for, the device's current settings are never
            // fetched.
            if (currentNames.Count == 0)
                return properties;

            var currentSettings = ApexZDriver.GetCurrentSettings() as CurrentSettings;
            // A certification wins over a preset when both are set. Casting to object lets ?? join
            // two unrelated types, and dynamic resolves the sampleParam, channelParam and
            // alarmParam members at runtime. If currentSettings is null, both sides are null and
            // the early return below is taken.
            dynamic parameters = (object)currentSettings?.CurrentCertification ?? currentSettings?.CurrentPreset;
            if (parameters == null)
                return properties;

            // Turns integer thresholds into a list of doubles, for example [5, 10] becomes [5.0,
            // 10.0].
            Func<IList<int>, object> thresholds = values => values.Select(i => (double)i).ToList();
            // All sixteen entries below are added whenever any current-settings name is requested,
            // not only the names that were asked for.
            properties.Add("Sample Time", parameters.sampleParam.sampleTime);
            properties.Add("Initial Delay", parameters.sampleParam.sampleDelay);
            properties.Add("Hold Time", parameters.sampleParam.sampleHold);
            properties.Add("Sample Cycle", parameters.sampleParam.sampleCycles);
            properties.Add("Sample Mode", parameters.sampleParam.sampleMode);
            // The location number comes from the current settings rather than from the preset or
            // certification, so CurrentLocation must not be null here.
            properties.Add("Location Number", currentSettings.CurrentLocation.locationNumber);
            properties.Add("Channel Max", parameters.channelParam.channelMax);
            properties.Add("Channel Enables", parameters.channelParam.channelEnable);
            properties.Add("Channel Alarm High Enables", parameters.alarmParam.alarmHighEnable);
            properties.Add("Channel Alarm High Thresholds", thresholds(parameters.alarmParam.alarmHighThreshold));
            properties.Add("Channel Alarm Low Enables", parameters.alarmParam.alarmLowEnable);
            properties.Add("Channel Alarm Low Thresholds", thresholds(parameters.alarmParam.alarmLowThreshold));
            properties.Add("Channel Warning High Enables", parameters.alarmParam.warningHighEnable);
            properties.Add("Channel Warning High Thresholds", thresholds(parameters.alarmParam.warningHighThreshold));
            properties.Add("Channel Warning Low Enables", parameters.alarmParam.warningLowEnable);
            properties.Add("Channel Warning Low Thresholds", thresholds(parameters.alarmParam.warningLowThreshold));
            return properties;
        }

        public override List<IDeviceRecord> GetHistoricRecords(int page = 1, int pageSize = 1000, 
            DateTime? startDateTime = null, DateTime? endDateTime = null, 
            List<int> locations = null, bool enableJsonExceptions = false)
        {
            var records = ApexZDriver.GetHistoricSamples(
                page, pageSize, 
                startDateTime, endDateTime, 
                locations, enableJsonExceptions);

            // The driver result is enumerated without a type, and each element is cast to the 2.0
            // SimplifiedSample. An element of another type throws InvalidCastException. Each
            // sample then becomes a device record through utility.GetDeviceRecordFromRaw.
            return ((System.Collections.IEnumerable)records).Cast<SimplifiedSample>().ToList().Select(sample =>
                    {
                        return utility.GetDeviceRecordFromRaw(sample);
                    }).ToList();
        }

        public override bool SetDefaultSetting(int location)
        {
            var defaultPreset = ApexZDriver.GetPreset(0, template: true, defaultPreset: true) as Preset;
            defaultPreset.sampleParam.sampleCycles = 0; // <- Continuous 
            // The location is checked before anything on the device is changed, so an unknown
            // number throws and leaves the current settings as they were.
            if ((ApexZDriver.GetLocations() as List<Location>).FirstOrDefault(lc => lc.locationNumber == location) == null)
                throw new InvalidLocationException("Selected location does not exist in device.");
                
            dynamic currentLocation = ApexZDriver.GetLocation(location);
            dynamic currentGroup = ApexZDriver.GetGroup(0, includeDefault: true, includeTemplate: true);
            var newSettings = ApexZDriver.GetCurrentSettings() as CurrentSettings;
            if (newSettings == null)
                return false;

            // Batch, certification and recipe are cleared along with the preset change.
            // GetProperties prefers a certification, so a leftover one would hide the new default
            // preset.
            newSettings.CurrentPreset = defaultPreset;
            newSettings.CurrentLocation = currentLocation as Location;
            newSettings.CurrentGroup = currentGroup as Group;
            newSettings.CurrentBatch = "";
            newSettings.CurrentCertification = null;
            newSettings.CurrentRecipe = null;
            var setSettings = ApexZDriver.UpdateCurrentSettings(newSettings).data as CurrentSettings;
            // Success is judged from the settings the device sends back: they must show the
            // requested location and preset number 0.
            return (setSettings != null && setSettings.CurrentLocation.locationNumber == location && setSettings?.CurrentPreset.presetNumber == 0);
        }

        public override IDictionary<ISetting, bool> SetProperties(IEnumerable<ISetting> settings, Type retryExcludedException = null)
        {
            IDictionary<ISetting, bool> propertySettingsDictionary = new Dictionary<ISetting, bool>();
            // Every sample setting receives the same bool, because the whole group is applied in a
            // single SetGroupProperty call.
            var instSettings = settings.Where((setting) => SampleSettings.Contains(setting.Name)).ToList();
            if (instSettings.Count > 0)
            {
                var instSettingsResult = SetGroupProperty("InstrumentSettings", instSettings);

                foreach (var setting in instSettings)
                {
                    propertySettingsDictionary.Add(setting, instSettingsResult);
                }
            }

            var locSettings = settings.Where((setting) => LocationSettings.Contains(setting.Name)).ToList();
            if (locSettings.Count > 0)
            {
                // Only the first location setting's Data is checked. For example, Data "3" is
                // accepted only if the device lists location 3.
                int newLocation = Convert.ToInt32(locSettings.FirstOrDefault().Data);
                if ((ApexZDriver.GetLocations() as List<Location>).FirstOrDefault(lc => lc.locationNumber == newLocation) == null)
                    throw new InvalidLocationException("Selected location does not exist in device.");
                
                // connectionLock is held while the location changes, so the change does not
                // overlap other work that takes the same lock.
                lock (connectionLock)
                {
                    var locSettingsResult = SetGroupProperty("LocationSettings", locSettings);

                    foreach (var setting in locSettings)
                    {
                        propertySettingsDictionary.Add(setting, locSettingsResult);
                    }
                }
            }

            return propertySettingsDictionary;
        }

        public override bool SetGroupProperty(string groupName, IEnumerable<ISetting> settings)
        {
            // Only the InstrumentSettings case assigns preset, and every other case returns, so
            // preset is always set when execution reaches the write below.
            Preset preset;
            switch (groupName)
            {
                case "InstrumentSettings":
                    // Starts from the default template preset rather than the active one, so any
                    // sample parameter not named in settings falls back to its template value.
                    preset = ApexZDriver.GetPreset(0, template: true, defaultPreset: true) as Preset;
                    foreach (var setting in settings)
                    {
                        switch (setting.Name)
                        {
                            case "Hold Time":
                                // int.Parse throws FormatException if Data is not an integer.
                                // Names that no case matches are ignored.
                                preset.sampleParam.sampleHold = int.Parse(setting.Data.ToString());
                                break;
                            case "Sample Time":
                                preset.sampleParam.sampleTime = int.Parse(setting.Data.ToString());
                                break;
                            case "Initial Delay":
                                preset.sampleParam.sampleDelay = int.Parse(setting.Data.ToString());
                                break;
                            case "Sample Cycle":
                                preset.sampleParam.sampleCycles = int.Parse(setting.Data.ToString());
                                break;
                        }
                    }
                    break;

                case "LocationSettings":
                    foreach (var setting in settings)
                    {
                        int newLocation;
                        // Names other than Location Number, and values that are not integers, are
                        // skipped without error, and the case still returns true.
                        if (setting.Name == "Location Number" && int.TryParse(setting.Data.ToString(), out newLocation))
                        {
                            ApexZDriver.ChangeCurrentLocation(newLocation);
                        }
                    }
                    return true;

                default:
                    // An unknown group name changes nothing on the device.
                    return false;
            }
            
            // If the device returns no current settings, the edited preset is never written, but
            // the method still returns true.
            var currentSettings = ApexZDriver.GetCurrentSettings() as CurrentSettings;
            if (currentSettings != null)
            {
                currentSettings.CurrentPreset = preset;
                currentSettings.CurrentCertification = null;
                currentSettings.CurrentRecipe = null;
                currentSettings.CurrentBatch = "";
                // The edited preset is stored first, and then the current settings that name it as
                // CurrentPreset are updated.
                ApexZDriver.UpdatePreset(preset);
                ApexZDriver.UpdateCurrentSettings(currentSettings);
            }

            return true;
        }
    }
}
