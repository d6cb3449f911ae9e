/*
 * Overrides three operations of the v200 translator so they use the v210 ApexZDriver types.
 * Historic samples are fetched one page at a time and converted one by one into device records.
 * Resetting to defaults and applying instrument settings follow the same steps: load the preset-0
 * template, edit it, read the current settings, swap in the new values while clearing batch,
 * certification and recipe, then send the result back to the driver. Location changes either go
 * into that settings update or go straight through ChangeCurrentLocation.
 */
using ApexZDriver.v200.Concretes;
using ApexZDriver.v210.Concretes;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;
using System;
using System.Collections.Generic;
using System.Linq;
using CurrentSettings = ApexZDriver.v210.Concretes.CurrentSettings;

namespace LORLEDOR.Communication.Socket.Concretes
{
    public partial class ApexZDriverTranslator_v210 : ApexZDriverTranslator_v200
    {
        public override List<IDeviceRecord> GetHistoricRecords(int page = 1, int pageSize = 1000, DateTime? startDateTime = null, DateTime? endDateTime = null, List<int> locations = null, bool enableJsonExceptions = false)
        {
            // Each returned sample must be a SimplifiedSample or Cast throws, and the first ToList
            // runs that cast over the whole page before any conversion starts.
            var samples = ApexZDriver.GetHistoricSamples(page, pageSize, startDateTime, endDateTime, locations, enableJsonExceptions)
                .Cast<SimplifiedSample>()
                .ToList()
                .Select(sample =>
            {
                return utility.GetDeviceRecordFromRaw(sample);
            });
            // The Select is lazy, so the conversion through utility runs here, and an empty page
            // gives an empty list.
            return samples.ToList();
        }

        public override bool SetDefaultSetting(int location)
        {
            // The preset-0 template is loaded and its sample cycle count set to zero before the
            // location is checked.
            Preset default_preset = ApexZDriver.GetPreset(presetNum: 0, template: true, defaultPreset: true, enableJsonExceptions: true) as Preset;
            default_preset.sampleParam.sampleCycles = 0;
            var host_location_found = ApexZDriver.GetLocations() as List<Location>;
            // Location numbers must match exactly, and an unknown number stops the method before
            // any current settings are read or written.
            if (host_location_found.FirstOrDefault(lc => lc.locationNumber == location) == null)
                throw new InvalidLocationException("Selected location does not exist in device.");

            dynamic changed_location = ApexZDriver.GetLocation(locNumber: location);
            dynamic default_group = ApexZDriver.GetGroup(0, true, true);
            CurrentSettings currentSettings = ApexZDriver.GetCurrentSettings() as CurrentSettings;
            // If the current settings cannot be read, nothing is sent and the caller gets false
            // instead of an exception.
            if (currentSettings == null)
                return false;

            currentSettings.CurrentPreset = default_preset;
            currentSettings.CurrentLocation = changed_location;
            currentSettings.CurrentGroup = default_group;
            // Batch becomes an empty string while certification and recipe become null, all in the
            // same update as the preset and location.
            currentSettings.CurrentBatch = "";
            currentSettings.CurrentCertification = null;
            currentSettings.CurrentRecipe = null;

            var updated_settings = ApexZDriver.UpdateCurrentSettings(currentSettings).data as CurrentSettings;
            // Success means the device returns the requested location and preset 0, so asking for
            // location 3 and getting back 5 gives false.
            bool updated_location = updated_settings != null && updated_settings.CurrentLocation.locationNumber == location;
            return updated_location && updated_settings?.CurrentPreset.presetNumber == 0;
        }

        public override bool SetGroupProperty(string groupName, IEnumerable<ISetting> settings)
        {
            switch (groupName)
            {
                case "InstrumentSettings":
                    {
                        // Edits always start from the preset-0 template, not the preset now in
                        // use, so any field not named below keeps its template value.
                        Preset current_preset = ApexZDriver.GetPreset(presetNum: 0, template: true, defaultPreset: true, enableJsonExceptions: true) as Preset;

                        // Names must match exactly and unknown names are ignored. int.Parse throws
                        // on data such as "1.5", and because that happens before any update, the
                        // driver is left unchanged.
                        foreach (var item in settings)
                        {
                            switch (item.Name)
                            {
                                case "Hold Time":
                                    current_preset.sampleParam.sampleHold = int.Parse(item.Data.ToString());
                                    break;
                                case "Sample Time":
                                    current_preset.sampleParam.sampleTime = int.Parse(item.Data.ToString());
                                    break;
                                case "Initial Delay":
                                    current_preset.sampleParam.sampleDelay = int.Parse(item.Data.ToString());
                                    break;
                                case "Sample Cycle":
                                    current_preset.sampleParam.sampleCycles = int.Parse(item.Data.ToString());
                                    break;
                            }
                        }
                        var current_setting = ApexZDriver.GetCurrentSettings() as CurrentSettings;
                        if (current_setting != null)
                        {
                            current_setting.CurrentPreset = current_preset;
                            current_setting.CurrentCertification = null;
                            current_setting.CurrentRecipe = null;
                            current_setting.CurrentBatch = "";

                            // The preset is saved before the settings that point to it. If current
                            // settings cannot be read, neither update happens, yet the method
                            // still returns true.
                            ApexZDriver.UpdatePreset(current_preset);
                            ApexZDriver.UpdateCurrentSettings(current_setting);
                        }

                        break;
                    }
                case "LocationSettings":
                    {
                        foreach (var item in settings)
                        {
                            if (item.Name == "Location Number")
                            {
                                // Non-numeric values are skipped without error, and if there are
                                // several Location Number entries each one is applied in order, so
                                // the last one wins.
                                if (int.TryParse(item.Data.ToString(), out int location))
                                {
                                    ApexZDriver.ChangeCurrentLocation(location);
                                }
                            }
                        }
                        break;
                    }
                default:
                    // Only the two group names above are handled, and any other name returns
                    // false.
                    return false;
            }
            // True only means the group name was recognised, because driver results are not
            // checked.
            return true;
        }
    }
}
