/*
 * Translates incoming settings and commands into calls on the ApexZDriver device object.
 * SetProperties sorts settings by name into instrument (sample) and location groups, passes each
 * group to SetGroupProperty, and records that group's single success flag against every setting in
 * it. SetGroupProperty edits recipe 0's sample parameters or switches the current location.
 * SendCommand maps command strings to driver calls, and GetGroupNames maps setting names to
 * deduplicated group names.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ApexZDriver.v101;
using ApexZDriver.v101.Concretes;
using ApexZDriver.Instrument;
using LORLEDOR.Core;
using LORLEDOR.Communication.Socket.Interfaces;

namespace LORLEDOR.Communication.Socket.Concretes
{
    public partial class ApexZDriverTranslator_v101 : IApexZDriverTranslator, IDisposable
    {
        /// <summary>
        /// Every setting in a group gets the same bool. A setting instance added twice makes
        /// Dictionary.Add throw ArgumentException.
        /// </summary>
        public virtual IDictionary<ISetting, bool> SetProperties(IEnumerable<ISetting> settings, Type retryExcludedException = null)
        {
            // Result to be returned.
            IDictionary<ISetting, bool> result = new Dictionary<ISetting, bool>();

            // Get settings related with instrument settings
            List<ISetting> instrumentSettings = settings.Where(setting => SampleSettings.Contains(setting.Name)).ToList();

            // if there are instrument settings, update them.
            if (instrumentSettings.Count > 0)
            {
                // The group name must match a case in SetGroupProperty's switch, or the result is
                // false.
                bool value = SetGroupProperty("InstrumentSettings", instrumentSettings);
                foreach (ISetting item in instrumentSettings)
                {
                    result.Add(item, value);
                }
            }

            // If Location Changed, set it.
            List<ISetting> locationSettings = settings.Where(setting => LocationSettings.Contains(setting.Name)).ToList();
            if (locationSettings.Count > 0)
            {
                // Count > 0 guarantees FirstOrDefault is not null here, so only the first location
                // setting's Data is validated; for example, Data "3" becomes 3.
                int newLocation = Convert.ToInt32(locationSettings.FirstOrDefault().Data);
                // If the location is missing, the exception leaves the method with no result
                // returned. Any instrument settings above have already been sent to the device by
                // then and stay applied.
                if ((ApexZDriver.GetLocations(false) as List<Location>).FirstOrDefault(lc => lc.locationNumber == newLocation) == null)
                {
                    throw new InvalidLocationException("Selected location does not exist in device.");
                }
                
                // Only the location write runs under connectionLock, so it is serialized with
                // other code holding the same lock.
                lock (connectionLock)
                {
                    bool value = SetGroupProperty("LocationSettings", locationSettings);
                    foreach (ISetting item in locationSettings)
                    {
                        result.Add(item, value);
                    }
                }
            }

            // Return Updated Invstrument Results
            return result;
        }

        public virtual bool SetGroupProperty(string groupName, IEnumerable<ISetting> settings)
        {
            switch (groupName)
            {
                case "InstrumentSettings":
                    // The recipe is dynamic, so sampleParam and its fields are bound at runtime; a
                    // missing member throws RuntimeBinderException.
                    dynamic updatedRecipe = ApexZDriver.GetRecipe(0, true, true, false);

                    // Set each change to corresponding recipe parameters.
                    foreach (ISetting setting in settings)
                    {
                        // Unknown names are ignored. int.Parse throws FormatException on data such
                        // as "2.5", which leaves the method before UpdateRecipe, so no edited
                        // field reaches the device.
                        switch (setting.Name)
                        {
                            case "Hold Time":
                                updatedRecipe.sampleParam.sampleHold = int.Parse(setting.Data.ToString());
                                break;
                            case "Sample Time":
                                updatedRecipe.sampleParam.sampleTime = int.Parse(setting.Data.ToString());
                                break;
                            case "Initial Delay":
                                updatedRecipe.sampleParam.sampleDelay = int.Parse(setting.Data.ToString());
                                break;
                            case "Sample Cycle":
                                updatedRecipe.sampleParam.sampleCycles = int.Parse(setting.Data.ToString());
                                break;
                            default:
                                break;
                        }
                    }

                    // Apply changes to the device.
                    ApexZDriver.UpdateRecipe(updatedRecipe);
                    // Recipe 0 is reselected only after the edited recipe has been written, so the
                    // device switches to the updated version.
                    ApexZDriver.ChangeCurrentRecipe(0, false);
                    break;
                case "LocationSettings":
                    foreach (ISetting setting in settings)
                    {
                        int locationNumber;
                        // Entries with another name or non-integer data are skipped silently, and
                        // the group still reports true.
                        if (setting.Name != "Location Number" || !int.TryParse(setting.Data.ToString(), out locationNumber))
                        {
                            continue;
                        }

                        ApexZDriver.ChangeCurrentLocation(locationNumber, false);
                    }
                    break;
                default:
                    // An unrecognized group makes no driver call and reports false to
                    // SetProperties.
                    return false;
            }

            // Return success
            return true;
        }

        /// <summary>
        /// Returns false for every input and makes no driver call.
        /// </summary>
        public bool SetProperty(string propertyName, string value)
        {
            return false;
        }

        // Send Command to start, stop, or set Time in the driver
        public bool SendCommand(string command, object value)
        {
            // Returns true only for the five recognized commands; any other string makes no driver
            // call.
            switch (command)
            {
                case "InstrumentStart":
                    ApexZDriver.Start(false);
                    break;
                case "InstrumentStop":
                    ApexZDriver.Stop(false);
                    break;
                case "SetRealTimeClock":
                    // Convert.ToDateTime returns DateTime.MinValue for a null value and parses
                    // strings with the current culture.
                    ApexZDriver.UpdateClock(Convert.ToDateTime(value), false);
                    break;
                case "EnableRemoteControl":
                    ApexZDriver.SetRemoteControl(true, false);
                    break;
                case "EnableLocalControl":
                    ApexZDriver.SetRemoteControl(false, false);
                    break;
                default:
                    return false;
            }

            return true;
        }

        // Find GroupName of settings.
        public IList<GroupName> GetGroupNames(IEnumerable<string> settings)
        {
            // predefine result list
            List<GroupName> result = new List<GroupName>();

            // Get Group Name for each setting.
            foreach(string setting in settings)
            {
                // The lists are checked in a fixed order, so a name found in several lists counts
                // only toward the first. Groups appear in the order first met: a status name then
                // a calibration name gives [Status, Calibration].
                if (calibrationSettingNames.Contains(setting))
                {
                    if (!result.Contains(GroupName.Calibration))
                        result.Add(GroupName.Calibration);
                    continue;
                }

                if (currentSettingNames.Contains(setting))
                {
                    if (!result.Contains(GroupName.CurrentSettings))
                        result.Add(GroupName.CurrentSettings);
                    continue;
                }

                if (statusSettingNames.Contains(setting))
                {
                    if (!result.Contains(GroupName.Status))
                        result.Add(GroupName.Status);
                    continue;
                }

                if (recordSettings.Contains(setting))
                {
                    if (!result.Contains(GroupName.DataRecord))
                        result.Add(GroupName.DataRecord);
                    continue;
                }
            }

            // An empty input, or names in no list, gives an empty list.
            return result;
        }

        private object GetThresholds(object thresholds)
        {
            // The input must be an IList<int>, or the cast throws InvalidCastException. For
            // example, [5, 10] becomes a List<double> [5.0, 10.0], returned as object.
            return ((IList<int>)thresholds).Select(i => (double)i).ToList();
        }
    }
}
