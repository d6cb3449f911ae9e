using System.Collections.Generic;
using System.Data;
using System.Linq;
using DortaTra.DataStructures.DataSets;
using DortaTra.Database;
using DortaTra.Reports.Models;

namespace DortaTra.Reports.DataTransforms {
    /// <summary>
    /// A utility class
    /// </summary>
    public class ExpressConfig {
        /// <summary>
        /// A connection object
        /// </summary>
        private readonly DatabaseConnection connection;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="connection">The <see cref="DatabaseConnection"/> that this reads from</param>
        public ExpressConfig(DatabaseConnection connection) {
            this.connection = connection;
        }

        /// <summary>
        /// Reads <see cref="LorledorAlarmTrigger"/> objects from the .dlx and returns them
        /// </summary>
        public IEnumerable<LorledorAlarmTrigger> GetAlarmTriggers() {
            var alarmTriggers = new List<LorledorAlarmTrigger>();
            var sqlString = "select name,enabled, units, alarm_high_enabled, alarm_low_enabled,warning_high_enabled,warning_low_enabled,alarm_high_value,alarm_low_value,warning_high_value,warning_low_value,trigger_type,alarm_delay_X_count,alarm_delay_Y_totalcount,alarm_delay_include_alarms,alarm_delay_include_warnings,alarm_delay_include_faults, id from alarm_trigger where trigger_type = 'DataLimits'";
            using (var result = connection.SqlSelect(sqlString)) {
                if (result != null) {
                    while (result.Read()) {
                        alarmTriggers.Add(CreateAlarmTriggerObject(result));
                    }
                }
            }
            return alarmTriggers;
        }

        /// <summary>
        /// Builds one empty NetworkSensor for each row of the Sensor table, so the count matches
        /// the sensors but every item is blank.
        /// </summary>
        public IEnumerable<NetworkSensor> GetNetworkConnections() {
            var networks = new List<NetworkSensor>();
            // Rows are read in column order, and the reader is not wrapped in a using block or
            // checked for null.
            var sensors = connection.SqlSelect("select Model, Name, Last_download, Flow_rate, Flow_rate_units, firmware_version, Cal_due_date, id from Sensor");
            while (sensors.Read()) {
                networks.Add(CreateNetworkSensor(sensors));
            }
            return networks;
        }

        private NetworkSensor CreateNetworkSensor(IDataReader result) {
            return new NetworkSensor();
        }

        /// <summary>
        /// Reads <see cref="Sensor"/> objects from the .dlx and returns them
        /// </summary>
        public IEnumerable<Sensor> GetSensors() {
            var sensors = new List<Sensor>();
            // If anything in the query or the loop throws, the caller gets an empty list instead
            // of the partial results.
            try {
                var sensorData = connection.SqlSelect("select Model, Name, Last_download, Flow_rate, Flow_rate_units, firmware_version, Cal_due_date, id from Sensor");
                while (sensorData.Read()) {
                    var sensor = CreateSensorObject(sensorData);
                    if (sensor != null) {
                        sensors.Add(sensor);
                    }
                }
            }
            catch (System.Exception) {
                return new List<Sensor>(); // return empty dataset
            }
            return sensors;
        }

        /// <summary>
        /// Reads the result of a Sql query and constructs a <see cref="LorledorAlarmTrigger"/> object with the information
        /// </summary>
        /// <param name="results">The results of a query on the database</param>
        /// <returns>A <see cref="LorledorAlarmTrigger"/> object</returns>
        private LorledorAlarmTrigger CreateAlarmTriggerObject(IDataReader results) {
            // Column 17 is the trigger id. Its data type is looked up with a second query while
            // this reader is still open.
            var dataType = GetAlarmDataType(results.GetInt32(17));
            // Column 2 holds the units string. Its long and short names are copied into a new
            // LorledorUnits.
            var unitType = new Units(results.GetString(2));
            return new LorledorAlarmTrigger {
                Name = results.GetString(0),
                Enabled = results.GetBoolean(1),
                Units = new LorledorUnits {
                    LongName = unitType.NameLong,
                    ShortName = unitType.NameShort
                },
                AlarmHighEnabled = results.GetBoolean(3),
                AlarmLowEnabled = results.GetBoolean(4),
                WarningHighEnabled = results.GetBoolean(5),
                WarningLowEnabled = results.GetBoolean(6),
                AlarmHigh = results.GetDouble(7),
                AlarmLow = results.GetDouble(8),
                WarningHigh = results.GetDouble(9),
                WarningLow = results.GetDouble(10),
                DelayX = results.GetInt32(12),
                DelayY = results.GetInt32(13),
                DelayAlarms = results.GetBoolean(14),
                DelayWarnings = results.GetBoolean(15),
                DataType = dataType.FullName
            };
        }

        /// <summary>
        /// Gets the <see cref="DataType"/> for this alarm
        /// </summary>
        /// <param name="triggerId">The id of the alarm</param>
        /// <returns>A <see cref="DataType"/> object</returns>
        private DataType GetAlarmDataType(int triggerId) {
            // The trigger id is an int, so formatting it straight into the SQL text cannot add
            // quote characters.
            var sqlString = string.Format("select param1 from alarm_trigger_data_source where source_type = 'DataType' and  alarm_trigger_id = '{0}'", triggerId);
            using (var dataTypeResult = connection.SqlSelect(sqlString)) {
                if (dataTypeResult != null && dataTypeResult.Read()) {
                    return new DataType(dataTypeResult.GetString(0));
                }
            }
            // When no DataType source row exists, the trigger gets a DataType built from an empty
            // string.
            return new DataType(string.Empty);
            
        }

        /// <summary>
        /// Reads the result of a Sql query and constructs a <see cref="Sensor"/> object with the information
        /// </summary>
        /// <param name="result">The results of a query on the database</param>
        /// <returns>A <see cref="Sensor"/> object</returns>
        private Sensor CreateSensorObject(IDataReader result) {
            var sensor = new Sensor();
            // Model and name are required. If either cannot be read as a string, the row is
            // skipped because the caller drops null results.
            try {
                sensor.Model = result.GetString(0);
                sensor.Name = result.GetString(1);
            }
            catch (System.Exception) {
                return null; // fail fast
            }
            // Anything not data revelant make it Optional
            try { sensor.LastDownload = result.GetDateTime(2); } catch (System.Exception) { sensor.LastDownload = System.DateTime.MinValue; }
            // Renders the flow rate with one decimal place and its units, for example 2.5 and
            // "L/min" give "2.5 L/min".
            try { sensor.FlowRate = string.Format("{0:F1} {1}", result.GetDouble(3), result.GetString(4)); } catch (System.Exception) { sensor.FlowRate = "Not Supported"; }
            try {
                var firmware = result.GetString(5);
                var rawFirmwareNumber = -1;
                // When the firmware text is not an integer, TryParse sets rawFirmwareNumber to 0,
                // so the raw text is shown unchanged.
                int.TryParse(firmware, out rawFirmwareNumber);
                if(sensor.Model?.StartsWith("ApexZ") ?? false) {
                    if (rawFirmwareNumber > 0) {
                        // Inserts dots after the first and third digits, for example 10203 becomes
                        // "1.02.03". A value of 5 stays "5", and 123 becomes "1.23".
                        var characters = ((double)rawFirmwareNumber).ToString(System.Globalization.CultureInfo.InvariantCulture).ToList();
                        if (characters.Count > 3) {
                            characters.Insert(3, '.');
                        }
                        if (characters.Count > 1) {
                            characters.Insert(1, '.');
                        }
                        sensor.Firmware = new string(characters.ToArray());
                    }
                    else {
                        sensor.Firmware = firmware;
                    }
                }
                else {
                    // For other models the number is treated as hundredths, for example 215
                    // becomes "2.15".
                    sensor.Firmware = rawFirmwareNumber > 0 ? string.Format("{0:f2}", rawFirmwareNumber / 100.0) : firmware;
                }
            }
            catch (System.Exception) { sensor.Firmware = "Not Supported"; }
            try { sensor.CalDueDate = result.GetString(6); } catch (System.Exception) { sensor.CalDueDate = "Not Supported"; }
            try { sensor.CalDueDate = result.GetString(6); } catch (System.Exception) { sensor.CalDueDate = "Not Supported"; }
            try {
                var number = result.GetInt32(7);
                // A negative Int32 is read back as its unsigned 32-bit value, for example -1 gives
                // "4294967295". Values are padded to nine digits, so 42 gives "000000042".
                sensor.SerialNumber = number < 0
                    ? (number + 4294967296).ToString("000000000")
                    : result.GetInt32(7).ToString("000000000");
            }
            catch (System.Exception) { sensor.SerialNumber = "Not Supported"; }
            return sensor;
        }
    }
    public class NetworkSensor {
    }
}
