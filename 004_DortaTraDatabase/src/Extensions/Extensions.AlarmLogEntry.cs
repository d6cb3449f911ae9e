/*
 * Gives an alarm log entry a display name by looking up its data set ID in DataSetServices.Items
 * and formatting the found configuration with the default ConfigDataSet name.
 */
using DortaTra.Database.DataSets;
using DortaTra.DataStructures.Alarming;
using DortaTra.DataStructures.DataSets;

namespace DortaTra.Database.Extensions
{
    public static class AlarmLogEntryExtensions
    {
        public static string DataSetName(this AlarmLogEntry alarmLogEntry)
        {
            ConfigDataSet cfgDataSet = null;
            cfgDataSet = DataSetServices.Items[alarmLogEntry.DataSetID];
            if (cfgDataSet == null)
            {
                return string.Empty;
            }
            return cfgDataSet.Name();
        }
    }
}
