/*
 * Gives report code one entry point onto the DortaTra database. It builds alarm, historic-record
 * and configuration readers over a shared connection, turns comma-separated filter strings into
 * arrays and forwards each query. The connection comes from the shared database services and falls
 * back to opening main.db3.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using DortaTra.Database;
using DortaTra.Reports.DataTransforms;
using DortaTra.Reports.Models;
using Security;

namespace DortaTra.ReportingData.DataAccess
{
    public class DortaTraDatabase
    {
        private readonly IAlarmTransform alarmTransform;
        private readonly IHistoricRecordsTransform dataRecordsTransform;
        private readonly ExpressConfig expressConfig;

        public DortaTraDatabase()
        {
            alarmTransform = new AlarmTransform(Connection);
            dataRecordsTransform = new HistoricRecordsTransform(Connection);
            expressConfig = new ExpressConfig(Connection);
        }
        
        /// <summary>
        /// Evaluated on every access, so the constructor reads it three times; while the shared
        /// Data connection is null, each read opens a new SQLite connection.
        /// </summary>
        private DatabaseConnection Connection => DortaTra.Database.Database.DatabaseServices.DB.Data ?? OpenMainDb();

        public IEnumerable<ReportAlarmLogEntry> GetAlarmLogEntries(string locations, string dataTypes, DateTime startDate,
            DateTime endDate)
        {
            // Spaces are stripped before splitting, so " 1, 2" becomes [1, 2]; an empty or
            // non-numeric item such as "1,,2" makes int.Parse throw FormatException.
            var locationsArray = locations.Replace(" ", string.Empty).Split(',').Select(int.Parse).ToArray();
            var dataTypesArray = dataTypes.Replace(" ", string.Empty).Split(',');

            var alarmLogEntries = alarmTransform.AlarmLogEntries(startDate, endDate, locationsArray, dataTypesArray);
            // Sorting here means callers get raise-time order whatever order the transform
            // returns.
            return alarmLogEntries.OrderBy(alarm => alarm.DateTimeAlarmRaised);
        }

        public IEnumerable<ChannelConfiguration> GetChannelConfigurations(string locations)
        {
            var locationsArray = locations.Replace(" ", string.Empty).Split(',').Select(int.Parse).ToArray();
            return null;
        }

        public IEnumerable<LorledorAlarmTrigger> GetAlarmTriggers()
        {
            return expressConfig.GetAlarmTriggers();
        }

        public IEnumerable<HistoricRecordsTransform.LorledorDataReportRecord> GetHistoricDataRecordsWithStatus(int location,
            string dataTypes, DateTime startDate, DateTime endDate)
        {
            var dataTypesArray = dataTypes.Replace(" ", string.Empty).Split(',');

            return dataRecordsTransform.GetRecords(startDate, endDate, location, dataTypesArray);
        }

        public IEnumerable<Sensor> GetSensors()
        {
            return expressConfig.GetSensors();
        }

        public IEnumerable<LorledorUser> GetUsers()
        {
            // The cached Items are reused when non-null and non-empty, otherwise LoadUsers runs;
            // Cast throws InvalidCastException for any element that is not a ConfigUser.
            var users = (DortaTra.Database.Database.UserServices.Items != null && DortaTra.Database.Database.UserServices.Items.Count != 0
                ? DortaTra.Database.Database.UserServices.Items
                : DortaTra.Database.Database.UserServices.LoadUsers(Connection)).Cast<ConfigUser>();

            return users.Select((configUser) => new LorledorUser(configUser)).ToList();
        }

        private static DatabaseConnectionSQLite OpenMainDb()
        {
            // The path is resolved against the process working directory.
            var assemblyDirectory = Environment.CurrentDirectory;
            var dbPath = System.IO.Path.Combine(assemblyDirectory, "main.db3");
            DatabaseConnectionSQLite database = new DatabaseConnectionSQLite();
            database.Open(dbPath, null);
            return database;
        }
    }
}
