using System;
using System.Collections;
using System.Data;
using System.Globalization;
using Bribelio.Instrumentation;
using DortaTra.Core;
using DortaTra.Database.Database;
using DortaTra.DataStructures.DataSets;

namespace DortaTra.Database.Properties
{
    /// <summary>
    /// Represents the parameters sent back to a subscribed event handler when 
    /// a property value has been modified
    /// </summary>
    public class EventArgsProperty : EventArgs
    {
        /// <summary>
        /// Member var
        /// </summary>
        private string m_sKey;

        /// <summary>
        /// Creates an instance of EventArgsProperty
        /// </summary>
        public EventArgsProperty(string sKey)
        {
            if (sKey == null)
            {
                sKey = string.Empty;
            }

            m_sKey = sKey;
        }

        /// <summary>
        /// Property
        /// </summary>
        public string Key
        {
            get
            {
                return m_sKey;
            }
        }
    }

    /// <summary>
    /// Used to provide centralized access to property keys
    /// </summary>
    public class Keys
    {
        /// <summary>
        /// Alarm/ACK Requires Predefined Description (bool)
        /// </summary>
        public const string AlarmAckMustSelectPredefined = "alarm_ack_must_select_predefined";

        /// <summary>
        /// Alarm/ACK Toast Notifications (bool)
        /// </summary>
        public const string AlarmAckAlertsEnable = "alarm_ack_alerts_enable";

        /// <summary>
        /// Database Auto Expire Enable (bool)
        /// </summary>
        public const string DatabaseAutoExpireEnable = "db_auto_expire_enable";
        /// <summary>
        /// Database Auto Expire Period (int)
        /// </summary>
        public const string DatabaseAutoExpireOlderThan = "db_auto_expire_older_than";

        /// <summary>
        /// Dataset Cumulative Counts Enabled (bool)
        /// </summary>
        public const string DataSetCumulativeCountsEnable = "dataset_cumulative_counts_enable";

        /// <summary>
        /// Dataset Differential Counts Enabled (bool)
        /// </summary>
        public const string DataSetDifferentialCountsEnable = "dataset_differential_counts_enable";

        /// <summary>
        /// Dataset IAQ Counts Enabled (bool)
        /// </summary>
        public const string DataSetIAQCountsEnable = "dataset_IAQ_counts_enable";

        /// <summary>
        /// Dataset Name Show Channel (bool)
        /// </summary>
        public const string DataSetNameShowChannel = "data_set_name_show_channel";
        /// <summary>
        /// Dataset Name Show Instrument (bool)
        /// </summary>
        public const string DataSetNameShowInstrument = "data_set_name_show_sensor";

        /// <summary>
        /// Dataset Name Show Location (bool)
        /// </summary>
        public const string DataSetNameShowLocation = "data_set_name_show_location";
        /// <summary>
        /// Dataset Name Show Type (bool)
        /// </summary>
        public const string DataSetNameShowType = "data_set_name_show_type";

        /// <summary>
        /// Dataset Normalized Counts Enabled (bool)
        /// </summary>
        public const string DataSetNormalizedCountsEnable = "dataset_normalized_counts_enable";

        /// <summary>
        /// Dataset Summation Counts Enabled (bool)
        /// </summary>
        public const string DataSetSummationCountsEnable = "dataset_summation_counts_enable";

        /// <summary>
        /// Active download address (string)
        /// </summary>
        public const string DownloadAddress = "download_address";

        /// <summary>
        /// Most current downloaded from IP address, the device is (string)
        /// </summary>
        public const string DownloadIPAddress = "download_ipaddress";

        /// <summary>
        /// Active read port (button) (int)
        /// </summary>
        public const string DownloadPort = "download_port";

        /// <summary>
        /// Hints Enable (bool)
        /// </summary>
        public const string HintsEnable = "hints_enable";

        /// <summary>
        /// Login Authenticate (bool)
        /// </summary>
        public const string LoginAuthenticate = "login_authenticate";

        /// <summary>
        /// Login Enable (bool)
        /// </summary>
        public const string LoginEnable = "login_enable";

        /// <summary>
        /// Login Enter Name (bool)
        /// </summary>
        public const string LoginEnterName = "login_enter_name";

        /// <summary>
        /// Login Minimum Password Length (enum)
        /// </summary>
        public const string LoginMinimumPasswordLength = "login_minimum_password_length";

        /// <summary>
        /// Login On Startup (bool)
        /// </summary>
        public const string LoginOnStartup = "login_on_startup";

        /// <summary>
        /// ConfigNotification.AccountSid
        /// </summary>
        public const string NotificationAccountSid = "notification_account_sid";

        /// <summary>
        /// ConfigNotification.AdvancedMode
        /// </summary>
        public const string NotificationAdvancedMode = "notification_advanced_mode";

        /// <summary>
        /// ConfigNotification.AssignedNumber
        /// </summary>
        public const string NotificationAssignedNumber = "notification_assigned_number";

        /// <summary>
        /// ConfigNotification.AuthenticationRequired
        /// </summary>
        public const string NotificationAuthenticationRequired = "notification_authentication_required";

        /// <summary>
        /// ConfigNotification.AuthToken
        /// </summary>
        public const string NotificationAuthToken = "notification_auth_token";

        /// <summary>
        /// ConfigNotification.EmailAddress
        /// </summary>
        public const string NotificationEmailAddress = "notification_email_address";
        /// <summary>
        /// ConfigNotification.Authentication
        /// </summary>                                                        
        public const string NotificationEmailAuthentication = "notification_email_authentication";
        /// <summary>
        /// ConfigNotification.EmailNotificationEnabled
        /// </summary>
        public const string NotificationEmailEnabled = "notification_email_enabled";
        /// <summary>
        /// ConfigNotification.Protocol
        /// </summary>
        public const string NotificationEmailEncryption = "notification_email_encryption";
        /// <summary>
        /// ConfigNotification.EmailPassword
        /// </summary>
        public const string NotificationEmailPassword = "notification_email_password";
        /// <summary>
        /// ConfigNotification.User
        /// </summary>
        public const string NotificationEmailUsername = "notification_email username";

        /// <summary>
        /// ConfigNotification.HostName
        /// </summary>
        public const string NotificationHostName = "notification_host_name";
        /// <summary>
        /// ConfigNotification.PortNumber
        /// </summary>
        public const string NotificationPortNumber = "notification_port_number";

        /// <summary>
        /// ConfigNotification.SmsNotificationEnabled
        /// </summary>
        public const string NotificationSmsEnabled = "notification_sms_enabled";
        /// <summary>
        /// ConfigNotification.Timeout
        /// </summary>
        public const string NotificationTimeout = "notification_timeout";

        /// <summary>
        /// Assumed Particle Density (double)
        /// </summary>
        public const string ParticleDensity = "particle_density";
        /// <summary>
        /// Particle Density Fixed (bool)
        /// </summary>
        public const string ParticleDensityIsFixed = "particle_density_is_fixed";

        /// <summary>
        /// Prompt User on Exit (bool)
        /// </summary>
        public const string PromptUserOnExit = "prompt_user_on_exit";

        /// <summary>
        /// Signatures Show Line (bool)
        /// </summary>
        public const string SignatureShowLine = "signature_show_line";
        /// <summary>
        /// Signatures Show Name (bool)
        /// </summary>
        public const string SignatureShowName = "signature_show_name";

        /// <summary>
        /// Summation Method Rolling (bool)
        /// </summary>
        public const string SummationMethodRolling = "summation_method_rolling";
        /// <summary>
        /// Assumed Summation Volume (double)
        /// </summary>
        public const string SummationVolume = "summation_volume";
        /// <summary>
        /// Summation Volume Fixed (bool)
        /// </summary>
        public const string SummationVolumeIsFixed = "summation_volume_is_fixed";
        /// <summary>
        /// Summation Volume Unit (unit type id)
        /// </summary>
        public const string SummationVolumeUnit = "summation_volume_unit";

        /// <summary>
        /// User's Preferred Airborne Normalized Counts Unit (unit type id)
        /// </summary>
        public const string UnitsAirborneNormalizedCounts = "units_concentration";

        /// <summary>
        /// User's Preferred Air Velocity Unit (unit type id)
        /// </summary>
        public const string UnitsAirVelocity = "units_air_velocity";

        /// <summary>
        /// User's Preferred Conductivity Sensor Unit (unit type id)
        /// </summary>
        public const string UnitsConductivitySensor = "units_conductivity_sensor";

        /// <summary>
        /// User's Preferred Diff Pressure Unit (unit type id)
        /// </summary>
        public const string UnitsDiffPressure = "units_diff_pressure";

        /// <summary>
        /// User's Preferred IAQ Mass Concentration Unit (unit type id)
        /// </summary>
        public const string UnitsIAQMassConcentration = "units_iaq_mass_concentration";

        /// <summary>
        /// User's Preferred Liquid Normalized Counts Unit (unit type id)
        /// </summary>
        public const string UnitsLiquidNormalizedCounts = "units_liquid_normalized_counts";

        /// <summary>
        /// User's Preferred Sample Time Unit (unit type id)
        /// </summary>
        public const string UnitsSampleTime = "units_sample_time";

        /// <summary>
        /// User's Preferred Sample Volume Unit (unit type id)
        /// </summary>
        public const string UnitsSampleVolume = "units_sample_volume";

        /// <summary>
        /// User's Preferred Temperature Unit (unit type id)
        /// </summary>
        public const string UnitsTemperature = "units_temperature";

        public const string WebServerEnabled = "web_server_enabled";

        public const string WebServerPort = "web_server_port";

        /// <summary>
        /// Window Hide When Minimized (bool)
        /// </summary>
        public const string WindowHideWhenMinimized = "window_hide_when_minimized";
        /// <summary>
        /// Window Startup State (integer)
        /// </summary>
        public const string WindowStartupState = "window_startup_state";

        /// <summary>
        /// Creates an instance of Keys
        /// </summary>
        private Keys()
        {
        }
    }

    /// <summary>
    /// Provides centralized access to custom properties for LORLEDOR
    /// </summary>
    public class PropertyManager
    {
        /// <summary>
        /// Member var
        /// </summary>
        private static EventHandler<EventArgsProperty> ModifiedPropertyEvent;

        /// <summary>
        /// Member var
        /// </summary>
        private static Hashtable s_hashProps = null;

        /// <summary>
        /// Creates an instance of PropertyManager
        /// </summary>
        private PropertyManager()
        {
        }

        #region Events

        /// <summary>
        /// Occurs when a property value is modified
        /// </summary>
        public static event EventHandler<EventArgsProperty> ModifiedProperty
        {
            add
            {
                ModifiedPropertyEvent += value;
            }
            remove
            {
                ModifiedPropertyEvent -= value;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Returns the value of sKey as string or returns sDefault if it is missing or an exception is thrown
        /// </summary>
        /// <param name="sKey">string</param>
        /// <param name="sDefault">string</param>
        /// <returns>string</returns>
        public static string Get(string sKey, string sDefault)
        {
            try
            {
                string sValue = (string)s_hashProps[sKey];
                if (sValue != null)
                {
                    return sValue;
                } 
                // Don't log here, because we have no way of knowing what the default is.
            }
            catch (Exception exc)
            {
                Logging.DiagnosticServices.Log(exc);
            }

            return sDefault;
        }

        /// <summary>
        /// Returns the value of sKey as bool or returns bDefault if it is missing or an exception is thrown
        /// </summary>
        /// <param name="sKey">string</param>
        /// <param name="bDefault">bool</param>
        /// <returns>bool</returns>
        public static bool Get(string sKey, bool bDefault)
        {
            try
            {
                string sValue = (string)s_hashProps[sKey];
                if (sValue != null)
                {
                    return Eval.IIf(sValue.Equals("0"), false, true);
                }
            }
            catch (Exception exc)
            {
                Logging.DiagnosticServices.Log(exc);
            }

            return bDefault;
        }

        /// <summary>
        /// Returns the value of sKey as int or returns iDefault if it is missing or an exception is thrown
        /// </summary>
        /// <param name="sKey">string</param>
        /// <param name="iDefault">int</param>
        /// <returns>int</returns>
        public static int Get(string sKey, int iDefault)
        {
            try
            {
                string sValue = (string)s_hashProps[sKey];
                if (sValue != null)
                {
                    return int.Parse(sValue);
                }
            }
            catch (Exception exc)
            {
                Logging.DiagnosticServices.Log(exc);
            }

            return iDefault;
        }

        public static double Get(string sKey, double dDefault)
        {
            try
            {
                string sValue = (string)s_hashProps[sKey];
                if (sValue != null)
                {
                    return double.Parse(sValue, CultureInfo.InvariantCulture);
                }
            }
            catch (Exception exc)
            {
                Logging.DiagnosticServices.Log(exc);
            }

            return dDefault;
        }

        /// <summary>
        /// Initializes the property manager
        /// </summary>
        public static void Init()
        {
            IDataReader results = null;
            string sql = string.Empty;

            AddPropertyToDatabase(Keys.AlarmAckMustSelectPredefined, "0");

            sql = Convert.ToInt32((UnitTypeID.ParticlesPerMilliliter)).ToString();
            sql = Convert.ToString(sql);
            AddPropertyToDatabase(Keys.UnitsLiquidNormalizedCounts, sql);

            AddPropertyToDatabase(Keys.WindowHideWhenMinimized, "0");

            AddPropertyToDatabase(Keys.WindowStartupState, WindowState.Normal.ToInvariantString());

            sql = Convert.ToInt32((UnitTypeID.MicroSiemensPerCentimeter)).ToString();
            sql = Convert.ToString(sql);

            AddPropertyToDatabase(Keys.UnitsConductivitySensor, sql);

            AddPropertyToDatabase(Keys.DownloadIPAddress, string.Empty);

            AddPropertyToDatabase(Keys.ParticleDensity, (2.5).ToString("F1", CultureInfo.InvariantCulture));
            AddPropertyToDatabase(Keys.SummationVolume, (1.0).ToString("F1", CultureInfo.InvariantCulture));
            sql = Convert.ToInt32((UnitTypeID.FeetCubed)).ToString();
            sql = Convert.ToString(sql);
            AddPropertyToDatabase(Keys.SummationVolumeUnit, sql);
            AddPropertyToDatabase(Keys.SummationMethodRolling, "1");

            sql = Convert.ToInt32((UnitTypeID.MicrogramsPerCubicMeter)).ToString();
            sql = Convert.ToString(sql);
            AddPropertyToDatabase(Keys.UnitsIAQMassConcentration, sql);

            AddPropertyToDatabase(Keys.DataSetCumulativeCountsEnable, "1");
            AddPropertyToDatabase(Keys.DataSetDifferentialCountsEnable, "0");
            AddPropertyToDatabase(Keys.DataSetIAQCountsEnable, "0");
            AddPropertyToDatabase(Keys.DataSetNormalizedCountsEnable, "0");
            AddPropertyToDatabase(Keys.DataSetSummationCountsEnable, "0");

            AddPropertyToDatabase(Keys.PromptUserOnExit, "1");

            // ConfigNotification
            AddPropertyToDatabase(Keys.NotificationEmailEnabled, "0");
            AddPropertyToDatabase(Keys.NotificationHostName, string.Empty);
            AddPropertyToDatabase(Keys.NotificationPortNumber, "0");
            AddPropertyToDatabase(Keys.NotificationEmailAddress, string.Empty);
            AddPropertyToDatabase(Keys.NotificationEmailPassword, string.Empty);
            AddPropertyToDatabase(Keys.NotificationAdvancedMode, "0");
            AddPropertyToDatabase(Keys.NotificationAuthenticationRequired, "0");
            AddPropertyToDatabase(Keys.NotificationEmailEncryption, string.Empty);
            AddPropertyToDatabase(Keys.NotificationEmailUsername, string.Empty);
            AddPropertyToDatabase(Keys.NotificationEmailAuthentication, string.Empty);
            AddPropertyToDatabase(Keys.NotificationSmsEnabled, "0");
            AddPropertyToDatabase(Keys.NotificationTimeout, "1500");
            AddPropertyToDatabase(Keys.NotificationAccountSid, string.Empty);
            AddPropertyToDatabase(Keys.NotificationAuthToken, string.Empty);
            AddPropertyToDatabase(Keys.NotificationAssignedNumber, string.Empty);

            AddPropertyToDatabase(Keys.WebServerEnabled, "1");
            AddPropertyToDatabase(Keys.WebServerPort, "5000");

            AddPropertyToDatabase(Keys.ParticleDensityIsFixed, "0");
            AddPropertyToDatabase(Keys.SummationVolumeIsFixed, "0");

            sql = "SELECT name, val FROM property";

            results = DatabaseServices.DB.Main.SqlSelect(sql);
            if (results == null)
            {
                return;
            }

            s_hashProps = new Hashtable(64);
            if (s_hashProps != null)
            {
                while (results.Read())
                {
                    s_hashProps.Add(results.GetString(0), results.GetString(1));
                }
            }

            results.Close();
            results.Dispose();

            try
            {
                // Stored doubles such as particle density and summation volume are converted once per database
                // from the current locale's format to the invariant format.

                 string locStr = (string)s_hashProps[Keys.ParticleDensity]; // Initial value that we expect this string to be in any database.

                if (!Get(Keys.ParticleDensityIsFixed, false))
                {
                    if (!locStr.Equals( ( 2.5).ToString("F1", CultureInfo.InvariantCulture),
                                        StringComparison.InvariantCultureIgnoreCase))
                    {
                        Set(Keys.ParticleDensity, Double.Parse(locStr)); // The existing value is parsed with the current locale and stored invariantly.
                    }

                    Set(Keys.ParticleDensityIsFixed, true);              // Now we will set this value so that no database ever gets set like this again.
                }

                // Repeat with Sample Volume
                string locStr2 = (string)s_hashProps[Keys.SummationVolume];
                if (!Get(Keys.SummationVolumeIsFixed, false))
                {
                    if (!locStr2.Equals((1.0).ToString("F1", CultureInfo.InvariantCulture), StringComparison.InvariantCultureIgnoreCase))
                    {
                        Set(Keys.SummationVolume, Double.Parse(locStr2)); // See comment above about shuttling an existing value in
                    }

                    Set(Keys.SummationVolumeIsFixed, true);
                }
            }
            catch (Exception e)
            {
                Logging.DiagnosticServices.Log("Error: There was a problem fixing the particle density and summation volume to the en-US locale.");
                Logging.DiagnosticServices.Log(e);
                throw e;
            }
        }


        /// <summary>
        /// Sets the string sValue to the key sKey.
        /// </summary>
        /// <param name="sKey">string</param>
        /// <param name="sValue">string</param>
        /// <returns>bool</returns>
        public static bool Set(string sKey, string sValue)
        {
            string sql = string.Empty;

            if (!s_hashProps.Contains(sKey))
            {
                return false;
            }

            s_hashProps[sKey] = sValue;

            sql = "UPDATE property SET val = " + DatabaseServices.DB.Main.Convert.StringToSql(sValue) + " WHERE name = " + DatabaseServices.DB.Main.Convert.StringToSql(sKey);
            if (DatabaseServices.DB.Main.SqlExecute(sql) <= 0)
            {
                return false;
            }

            if (ModifiedPropertyEvent != null)
            {
                ModifiedPropertyEvent(null, new EventArgsProperty(sKey));
            }

            return true;
        }

        /// <summary>
        /// Sets the bool bValue to the key sKey.
        /// </summary>
        /// <param name="sKey">string</param>
        /// <param name="bValue">bool</param>
        /// <returns>bool</returns>
        public static bool Set(string sKey, bool bValue)
        {
            return Set(sKey, Convert.ToString(Eval.IIf(bValue, "1", "0")));
        }

        /// <summary>
        /// Sets the int iValue to the key sKey.
        /// </summary>
        /// <param name="sKey">string</param>
        /// <param name="iValue">int</param>
        /// <returns>bool</returns>
        public static bool Set(string sKey, int iValue)
        {
            return Set(sKey, iValue.ToString());
        }

        public static bool Set(string sKey, double dValue)
        {
            return Set(sKey, dValue.ToString(CultureInfo.InvariantCulture));
        }

        /// <summary>
        /// Utility function adds the property sKey with the value sValue to the database if it does not exist yet
        /// </summary>
        /// <param name="sKey"></param>
        private static void AddPropertyToDatabase(string sKey, string sValue)
        {
            IDataReader results = null;
            string sql = string.Empty;

            if (sKey == null)
            {
                return;
            }
            if (sKey.Length <= 0)
            {
                return;
            }
            if (sValue == null)
            {
                sValue = string.Empty;
            }

            string sqlSelect = "SELECT 1 FROM property WHERE name = " + DatabaseServices.DB.Main.Convert.StringToSql(sKey);
            results = DatabaseServices.DB.Main.SqlSelect(sqlSelect);
            if (results == null)
            {
                return;
            }
            
            if (!results.Read())
            {
                sql = "INSERT INTO property (name, val) VALUES (" + DatabaseServices.DB.Main.Convert.StringToSql(sKey) + ", " + DatabaseServices.DB.Main.Convert.StringToSql(sValue) + ")";
                DatabaseServices.DB.Main.SqlExecute(sql);

                results = DatabaseServices.DB.Main.SqlSelect(sqlSelect);
            }

            if (results != null)
            {
                results.Close();
                results.Dispose();
            }
        }

        #endregion
    }
}
