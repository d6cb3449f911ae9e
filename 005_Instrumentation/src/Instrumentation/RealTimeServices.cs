/*
 * Coordinates real-time data collection as a static service. It builds IO connections and
 * real-time drivers from the contact, driver and connection configurations, polls every connection
 * from a service timer, logs differences between old and new configurations, and reacts to
 * license, status and system-clock events. Init and Update run UpdateDrivers, which prunes stale
 * items on the caller's thread and then builds, reconfigures and starts drivers on a background
 * task. The s_bUpdatingDrivers flag is shared by that task and the service tick, and the tick is
 * skipped while it is set. Status and clock events only set flags, which the next service tick
 * turns into messages to every connection. Nothing is polled until DataCollectionTimer is assigned
 * and DataCollectionEnabled is set.
 */
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Timers;
using System.ComponentModel;
using ExpressDconTester.ExpressWrappers;
using Bribelio.Core;
using Logging;
using DortaTra.Core;
using DortaTra.Database;
using DortaTra.Database.Database;
using DortaTra.Database.Instrumentation;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.Instrumentation.Drivers;
using DortaTra.Database.Instrumentation.IO;
using DortaTra.Database.Locations;
using DortaTra.Database.Licensing;
using DortaTra.Database.Statuses;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.DataStructures.Instrumentation.IO;
using DortaTra.DataStructures.Locations;
using DortaTra.DataStructures.Statuses;
using DortaTra.Instrumentation.Drivers.Lorledor.DataCollector;
using DortaTra.Instrumentation.IO.DataCollector;
using Microsoft.Win32;
using static DortaTra.Database.Instrumentation.Drivers.DriverRt;
using Timer = System.Timers.Timer;

namespace Instrumentation
{
    public class RealTimeServices
    {
        /// <summary>
        /// Created in the static constructor with a 10-second threshold. SystemEvents_TimeChanged
        /// calls CheckClock, and HasClockChanged stays set until the next service tick sends a
        /// clock update and calls Reset.
        /// </summary>
        private static ClockChangeDetector s_clockChangeDetector;

        /// <summary>
        /// Set by status events when the license allows instruments. The next service tick reads
        /// it, clears it and sends DriverMsgRtUpdateStatus to every connection.
        /// </summary>
        private static bool s_bStatusesUpdated;

        /// <summary>
        /// Backing field of s_timService. Assign it only through that property so that the Elapsed
        /// handler follows the timer.
        /// </summary>
        private static Timer s_timServiceField;

        public const int DefaultServiceTimerInterval = 100;

        /// <summary>
        /// Runs every 100 ms from the static constructor onward and keeps s_dtRecentSystemTime
        /// current, independently of the service timer.
        /// </summary>
        private static Timer s_timRecordDateTime;

        private static bool s_bBufferDownloadLogging;

        private static bool s_bCheckSampleTimeInterval;

        private static bool s_bLogHWIds;

        private static bool productionMode;

        /// <summary>
        /// Fallback for NewLocationID when every ID from 1 to 200 is in use. The static constructor
        /// sets it to 200.
        /// </summary>
        private static int iNewLocationID;
        /// <summary>
        /// True while the background task started by UpdateDrivers is running. A second
        /// UpdateDrivers call waits on it, and service ticks return early while it is set. The
        /// task's finally block clears it.
        /// </summary>
        private static bool s_bUpdatingDrivers;

        /// <summary>
        /// Time of the latest 100 ms record tick. The clock-change log entry prints it as the time
        /// before the change.
        /// </summary>
        private static DateTime s_dtRecentSystemTime;

        /// <summary>
        /// Starts as DateTime.MinValue, so the first service tick on a Sunday at or after 03:30
        /// already sees more than a day elapsed and sends a clock update.
        /// </summary>
        private static DateTime s_dtLastClockUpdate;

        /// <summary>
        /// Guards against overlapping service ticks, because a System.Timers.Timer can raise
        /// Elapsed again before the previous handler returns.
        /// </summary>
        private static bool s_bServicing;

        /// <summary>
        /// The setter moves the Elapsed subscription from the old timer to the new one. Only the
        /// current timer drives servicing, and a replaced timer keeps no handler.
        /// </summary>
        private static Timer s_timService
        {
            get { return s_timServiceField; }
            set
            {
                if (s_timServiceField != null)
                {
                    s_timServiceField.Elapsed -= s_timService_Elapsed;
                }

                s_timServiceField = value;

                if (s_timServiceField != null)
                {
                    s_timServiceField.Elapsed += s_timService_Elapsed;
                }
            }
        }

        /// <summary>
        /// All members are static, so no instance is ever created.
        /// </summary>
        private RealTimeServices()
        {
        }

        /// <summary>
        /// Runs once before the class is first used. It sets the defaults, starts the 100 ms
        /// time-recording timer and wires the connection, status, license and system-time events.
        /// s_timService stays null, so data collection is off until a timer is assigned.
        /// </summary>
        static RealTimeServices()
        {
            s_bBufferDownloadLogging = false;
            s_bCheckSampleTimeInterval = false;
            s_bLogHWIds = false;
            productionMode = false;
            iNewLocationID = 200;
            s_dtRecentSystemTime = DateTime.Now;
            s_clockChangeDetector = new ClockChangeDetector
            {
                TimeThreshold = TimeSpan.FromSeconds(10.0)
            };
            s_timService = null;
            s_bStatusesUpdated = false;
            s_timRecordDateTime = new Timer(100.0)
            {
                Enabled = true
            };
            s_timRecordDateTime.Elapsed += (object sender, ElapsedEventArgs args) =>
            {
                // SystemEvents.TimeChanged is raised on Windows only; elsewhere a jump between two
                // ticks stands in for it.
                if (Environment.OSVersion.Platform != PlatformID.Win32NT
                    && (DateTime.Now - s_dtRecentSystemTime).Duration() > s_clockChangeDetector.TimeThreshold)
                    SystemEvents_TimeChanged(sender, args);
                // Recorded after the check, so each tick compares against the previous one. For
                // example, a tick at 12:00:00.1 followed by the clock being set to 12:05 gives a
                // five-minute jump, which is over 10 s and raises the change handler.
                s_dtRecentSystemTime = DateTime.Now;
            };
            // The event subscriptions stay in place for the life of the process. Only
            // SystemEvents.TimeChanged is detached, on process exit.
            InstrumentServices.ModifiedInstrument += ConnectionServices.InstrumentServices_ModifiedInstrument;
            ConnectionServices.UpdateDataCollectionStatus += UpdateDataCollectionStatus;
            StatusServices.UpdatedStatus += StatusServices_UpdatedStatus;
            StatusServices.RemovedStatus += StatusServices_RemovedStatus;
            LicenseMonitor.LicenseNotFound += LicenseMonitor_LicenseNotFound;
            LicenseMonitor.LicenseFound += LicenseMonitor_LicenseFound;
            SystemEvents.TimeChanged += SystemEvents_TimeChanged;
            AppDomain.CurrentDomain.ProcessExit += (object sender, EventArgs args) =>
            {
                SystemEvents.TimeChanged -= SystemEvents_TimeChanged;
            };
            InstrumentControllerService.InitializeControllerService();
        }

        /// <summary>
        /// Initializes connections, then contacts, then drivers, because UpdateDrivers reads all
        /// three. The result of UpdateDrivers is ignored here.
        /// </summary>
        public static void Init()
        {
            ConnectionServices.Init();
            InstrumentContactServices.Init();
            DriverServices.Init();
            UpdateDrivers();
        }

        /// <summary>
        /// Returns false at the first failing step. UpdateDrivers reports true as soon as its
        /// background task has started, so UpdateDatabase can run while drivers are still being
        /// built.
        /// </summary>
        public static bool Update()
        {
            if (!UpdateDrivers())
            {
                return false;
            }

            if (!UpdateDatabase())
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Assigning the timer that is already set returns early. Assigning null detaches the
        /// handler, and DataCollectionEnabled then reads false and ignores writes.
        /// </summary>
        public static Timer DataCollectionTimer
        {
            get { return s_timService; }
            set
            {
                if ((object)value == s_timService)
                    return;

                s_timService = value;
            }
        }

        /// <summary>
        /// Reads false when there is no timer.
        /// </summary>
        public static bool DataCollectionEnabled
        {
            get
            {
                if (s_timService == null) return false;

                return s_timService.Enabled;
            }
            // The value is ignored when there is no timer, and enabling is also ignored when the
            // license allows no instruments (MaxInstruments <= 0). Disabling always goes through.
            // CommunicationsEnabled is switched on every connection before the timer, skipping
            // null collections and connections.
            set
            {
                if (s_timService == null)
                    return;

                if (value && MaxInstruments <= 0)
                    return;

                foreach (IoConnCollection ioConns in ConnectionServices.IoConnCollections)
                {
                    if (ioConns == null) continue;

                    foreach (IoConn ioConn in ioConns)
                    {
                        if (ioConn == null) continue;

                        ioConn.CommunicationsEnabled = value;
                    }
                }

                s_timService.Enabled = value;
            }
        }

        /// <summary>
        /// Stays false while collection is disabled. Otherwise it is true as soon as any real-time
        /// driver on any connection is in a state other than Stopped.
        /// </summary>
        public static bool HasActiveDrivers
        {
            get
            {
                if (DataCollectionEnabled == false) return false;

                foreach (IoConnCollection ioConns in ConnectionServices.IoConnCollections)
                {
                    foreach (IoConn ioConn in ioConns)
                    {
                        foreach (Driver driver in ioConn.Drivers)
                        {
                            if (driver is DortaTra.Database.Instrumentation.Drivers.DriverRt
                                && (driver.DriverState != DriverState.Stopped)
                                )
                                return true;
                        }
                    }
                }

                return false;
            }
        }

        public static int MaxInstruments
        {
            get { return LicenseMonitor.StartupLicense.MaxRealTimeInstruments; }
        }

        public static bool UnlimitedInstrumentsSupported
        {
            get
            {
                return LicenseMonitor.StartupLicense.SupportsUnlimitedRealTimeInstruments();
            }
        }

        /// <summary>
        /// The BitArray has 201 bits so that IDs 1 to 200 index directly and bit 0 goes unused. IDs
        /// outside that range are ignored. The scan runs down from 200 and returns the highest free
        /// ID. For example, if contacts use 200 and 199, the method returns 198. When all 200 are
        /// taken, it returns iNewLocationID.
        /// </summary>
        public static int NewLocationID()
        {
            var bitArray = new BitArray(201);
            bitArray.SetAll(false);
            foreach (ConfigInstrumentContact instrumentContact in InstrumentContactServices.InstrumentContacts)
            {
                if (instrumentContact.LocationID > 0 && instrumentContact.LocationID <= 200) bitArray.Set(instrumentContact.LocationID, true);
            }
            for (var i = 200; i >= 1; i--)
            {
                if (!bitArray.Get(i)) return i;
            }
            return iNewLocationID;
        }

        public static bool BufferDownloadLogging
        {
            get { return s_bBufferDownloadLogging; }
            set { s_bBufferDownloadLogging = value; }
        }

        public static bool CheckSampleTimeInterval
        {
            get { return s_bCheckSampleTimeInterval; }
            set { s_bCheckSampleTimeInterval = value; }
        }

        public static bool LogHWIds
        {
            get { return s_bLogHWIds; }
            set { s_bLogHWIds = value; }
        }

        public static bool ProductionMode
        {
            get { return productionMode; }
            set { productionMode = value; }
        }

        /// <summary>
        /// Dispatches to the serial or Ethernet overload only when both configurations have the
        /// same subtype. A null or mixed pair logs nothing.
        /// </summary>
        public static void LogChanges(ConfigConn cfgNew, ConfigConn cfgOld)
        {
            if (cfgNew == null || cfgOld == null) return;
            if (cfgNew is ConfigConnSerial && cfgOld is ConfigConnSerial)
            {
                LogChanges(cfgNew as ConfigConnSerial, cfgOld as ConfigConnSerial);
            }
            else if (cfgNew is ConfigConnEthernet && cfgOld is ConfigConnEthernet)
            {
                LogChanges(cfgNew as ConfigConnEthernet, cfgOld as ConfigConnEthernet);
            }
        }

        /// <summary>
        /// Writes one Modify entry per property that differs, each naming the connection. The port
        /// message passes only the old port and the name. The enable message receives 1 when the
        /// connection is now enabled and -1 when it is not.
        /// </summary>
        public static void LogChanges(ConfigConnSerial cfgNew, ConfigConnSerial cfgOld)
        {
            string text = null;
            if (cfgNew == null || cfgOld == null) return;
            if (cfgOld.ComPort != cfgNew.ComPort)
            {
                text = Strings.LogRTConnectionSerialPortChanged;
                text = string.Format(text, cfgOld.ComPort, ((ConfigConn)cfgNew).Name);
                LogServices.Write(LogEntryType.Modify, text, false);
            }
            if (((ConfigConn)cfgOld).Enabled != ((ConfigConn)cfgNew).Enabled)
            {
                text = Strings.LogRTConnectionSerialEnableChanged;
                text = string.Format(text, Eval.IIf(((ConfigConn)cfgNew).Enabled, 1, -1), ((ConfigConn)cfgNew).Name);
                LogServices.Write(LogEntryType.Modify, text, false);
            }
            if (!cfgOld.BaudRate.Equals(cfgNew.BaudRate))
            {
                text = Strings.LogRTConnectionSerialBaudRateChanged;
                text = string.Format(text, cfgOld.BaudRate.Name, cfgNew.BaudRate.Name, ((ConfigConn)cfgNew).Name);
                LogServices.Write(LogEntryType.Modify, text, false);
            }
            if (cfgOld.DataBits != cfgNew.DataBits)
            {
                text = Strings.LogRTConnectionSerialDataBitsChanged;
                text = string.Format(text, cfgOld.DataBits, cfgNew.DataBits, ((ConfigConn)cfgNew).Name);
                LogServices.Write(LogEntryType.Modify, text, false);
            }
            if (cfgOld.StopBits != cfgNew.StopBits)
            {
                text = Strings.LogRTConnectionSerialStopBitsChanged;
                text = string.Format(text, cfgOld.StopBits, cfgNew.StopBits, ((ConfigConn)cfgNew).Name);
                LogServices.Write(LogEntryType.Modify, text, false);
            }
            if (!cfgOld.Parity.Equals(cfgNew.Parity))
            {
                text = Strings.LogRTConnectionSerialParityChanged;
                text = string.Format(text, cfgOld.Parity.Name, cfgNew.Parity.Name, ((ConfigConn)cfgNew).Name);
                LogServices.Write(LogEntryType.Modify, text, false);
            }
        }

        public static void LogChanges(ConfigConnEthernet cfgNew, ConfigConnEthernet cfgOld)
        {
            string text = null;
            bool flag = false;
            if (cfgNew == null || cfgOld == null) return;
            flag = false;
            // The IP address is compared only when both sides have one. An address or port
            // difference, or both, produces a single destination-changed entry.
            if (cfgOld.IPAddress != null && cfgNew.IPAddress != null && !cfgOld.IPAddress.Equals(cfgNew.IPAddress)) flag = true;
            if (cfgOld.Port != cfgNew.Port) flag = true;
            if (flag)
            {
                text = Strings.LogRTConnectionEthernetDestinationChanged;
                text = string.Format(text, ((ConfigConn)cfgOld).Name, ((ConfigConn)cfgNew).Name);
                LogServices.Write(LogEntryType.Modify, text, false);
            }
            if (((ConfigConn)cfgOld).Enabled != ((ConfigConn)cfgNew).Enabled)
            {
                text = Strings.LogRTConnectionEthernetEnableChanged;
                text = string.Format(text, Eval.IIf(((ConfigConn)cfgNew).Enabled, 1, -1), ((ConfigConn)cfgNew).Name);
                LogServices.Write(LogEntryType.Modify, text, false);
            }
        }

        /// <summary>
        /// Every message names the connection of the new configuration. If that connection is not
        /// found, nothing is logged. Enable, sampling and pause changes pass 1 or -1 for the new
        /// state together with the new address.
        /// </summary>
        public static void LogChanges(ConfigInstrumentContact cfgNew, ConfigInstrumentContact cfgOld)
        {
            ConfigConn configConn = null;
            ConfigLocation configLocation = null;
            ConfigLocation configLocation2 = null;
            string text = null;
            string text2 = null;
            if (cfgNew == null || cfgOld == null) return;
            configConn = ConnectionServices.GetConnection(cfgNew.ConnectionType, cfgNew.ConnectionID);
            if (configConn == null) return;
            text = configConn.Name;
            if (cfgOld.InstrumentAddress != cfgNew.InstrumentAddress)
            {
                text2 = Strings.LogRTInstrumentContactAddressChanged;
                text2 = string.Format(text2, cfgOld.InstrumentAddress, cfgNew.InstrumentAddress, text);
                LogServices.Write(LogEntryType.Modify, text2, false);
            }
            if (cfgOld.Enabled != cfgNew.Enabled)
            {
                text2 = Strings.LogRTInstrumentContactEnableChanged;
                text2 = string.Format(text2, Eval.IIf(cfgNew.Enabled, 1, -1), cfgNew.InstrumentAddress, text);
                LogServices.Write(LogEntryType.Modify, text2, false);
            }
            if (cfgOld.Sampling != cfgNew.Sampling)
            {
                text2 = Strings.LogRTInstrumentContactSamplingChanged;
                text2 = string.Format(text2, Eval.IIf(cfgNew.Sampling, 1, -1), cfgNew.InstrumentAddress, text);
                LogServices.Write(LogEntryType.Modify, text2, false);
            }
            if (cfgOld.Pause != cfgNew.Pause)
            {
                text2 = Strings.LogRTInstrumentContactPauseChanged;
                text2 = string.Format(text2, Eval.IIf(cfgNew.Pause, 1, -1), cfgNew.InstrumentAddress, text);
                LogServices.Write(LogEntryType.Modify, text2, false);
            }
            // The assignments inside the condition look up both locations. The entry is written
            // only when the ID changed and both lookups return a location.
            if (cfgOld.LocationID != cfgNew.LocationID && (configLocation = LocationServices.Items[cfgOld.LocationID]) != null && (configLocation2 = LocationServices.Items[cfgNew.LocationID]) != null)
            {
                text2 = Strings.LogRTInstrumentContactLocationChanged;
                text2 = string.Format(text2, configLocation.NameLong, configLocation2.NameLong, cfgNew.InstrumentAddress, text);
                LogServices.Write(LogEntryType.Modify, text2, false);
            }
        }

        /// <summary>
        /// Builds a suffix from the first contact that uses the new driver's ID, for example "
        /// instrument address 5 on Line A.". If no contact uses it, nothing is logged.
        /// </summary>
        public static void LogChanges(ConfigDriver cfgNew, ConfigDriver cfgOld)
        {
            ConfigConn configConn = null;
            string text = null;
            string text2 = null;
            string text3 = null;
            string text4 = null;
            if (cfgNew == null || cfgOld == null) return;
            text = string.Empty;

            foreach (ConfigInstrumentContact instrumentContact in InstrumentContactServices.InstrumentContacts)
            {
                if (instrumentContact == null || instrumentContact.DriverID != cfgNew.DriverID) continue;

                configConn = ConnectionServices.GetConnection(instrumentContact.ConnectionType, instrumentContact.ConnectionID);
                text = " instrument address " + instrumentContact.InstrumentAddress + " on " + configConn.Name + ".";
                break;
            }
            if (text.Length <= 0) return;
            // A change of driver type gives a single entry, and the parameters are not compared,
            // since they belong to different drivers.
            if (cfgOld.DriverType.ID != cfgNew.DriverType.ID)
            {
                text2 = cfgOld.DriverType.Name;
                text3 = cfgNew.DriverType.Name;
                text4 = "Changed driver from \"" + text2 + "\" to \"" + text3 + "\" for" + text;
                LogServices.Write(LogEntryType.Modify, text4, false);
                return;
            }
            // Three passes follow, each comparing the display names from GetParamValueName. Added
            // means the old value is empty and the new one is not. Removed means the reverse.
            // Modified means both are non-empty and differ. Underscores in keys print as spaces,
            // so sample_time appears as "sample time".
            foreach (ConfigDriverParam configDriverParam in cfgNew.Parameters)
            {
                if (configDriverParam == null) continue;

                text2 = cfgOld.Parameters.get_Param(configDriverParam.Key);
                text2 = Drivers.DriverFactory.GetParamValueName(configDriverParam.Key, text2);
                text3 = configDriverParam.Value;
                text3 = Drivers.DriverFactory.GetParamValueName(configDriverParam.Key, text3);

                if (text2.Length <= 0 && text3.Length > 0)
                {
                    text4 = configDriverParam.Key.Replace("_", " ");
                    text4 = "Added \"" + text4 + "\" " + text3 + " to" + text;
                    LogServices.Write(LogEntryType.Modify, text4, false);
                }
            }

            // This pass iterates the old parameters so that keys absent from the new set are
            // found.
            foreach (ConfigDriverParam configDriverParam in cfgOld.Parameters)
            {
                if (configDriverParam == null) continue;

                text2 = configDriverParam.Value;
                text2 = Drivers.DriverFactory.GetParamValueName(configDriverParam.Key, text2);
                text3 = cfgNew.Parameters.get_Param(configDriverParam.Key);
                text3 = Drivers.DriverFactory.GetParamValueName(configDriverParam.Key, text3);

                if (text2.Length > 0 && text3.Length <= 0)
                {
                    text4 = configDriverParam.Key.Replace("_", " ");
                    text4 = "Removed \"" + text4 + "\" from" + text;
                    LogServices.Write(LogEntryType.Modify, text4, false);
                }
            }

            foreach (ConfigDriverParam configDriverParam in cfgNew.Parameters)
            {
                if (configDriverParam == null) continue;

                text2 = cfgOld.Parameters.get_Param(configDriverParam.Key);
                text2 = Drivers.DriverFactory.GetParamValueName(configDriverParam.Key, text2);
                text3 = configDriverParam.Value;
                text3 = Drivers.DriverFactory.GetParamValueName(configDriverParam.Key, text3);

                if (text2.Length > 0 && text3.Length > 0 && !text2.Equals(text3))
                {
                    text4 = configDriverParam.Key.Replace("_", " ");
                    text4 = "Modified \"" + text4 + "\" from " + text2 + " to " + text3 + " for" + text;
                    LogServices.Write(LogEntryType.Modify, text4, false);
                }
            }
        }

        /// <summary>
        /// Checks whether one more contact with the requested sample time fits on the same
        /// connection. Only the other contacts on that connection with LORLEDOR_DCBASE drivers are
        /// counted, and the contact being checked is excluded by its ContactID. A 1-second check
        /// passes only when no other contact there uses the 1-second update. A 30-second check
        /// passes while fewer than 10 others sample faster than 30 seconds. Any other check type
        /// always passes.
        /// </summary>
        public static bool IsNumInstrumentsWithinLimit(
            ConfigInstrumentContact cfgContactToCheck,
            ref SampleTimeTypeToCheck checkType
            )
        {
            var count = 0;

            foreach (ConfigInstrumentContact ic in InstrumentContactServices.InstrumentContacts)
            {
                if (ic != null &&
                    ic.ContactID != cfgContactToCheck.ContactID &&
                    ic.ConnectionID == cfgContactToCheck.ConnectionID &&
                    ic.ConnectionType == cfgContactToCheck.ConnectionType)
                {
                    ConfigDriver configDriver = DriverServices.Drivers[ic.DriverID];
                    if (configDriver != null && configDriver.Parameters != null)
                    {
                        // Only drivers of type RtLorledorApc are counted.
                        if (configDriver.DriverType.ID == DriverTypeID.RtLorledorApc)
                        {
                            var val = string.Empty;
                            var lorledor1SecondDataUpdate = false;
                            val = configDriver.Parameters.get_Param("one_sec_data_update");
                            if (val.Length > 0)
                            {
                                // The flag is stored as a byte string, so "1" gives true and "0"
                                // gives false. An empty value counts as false.
                                lorledor1SecondDataUpdate = Convert.ToBoolean(byte.Parse(val));
                            }
                            else
                            {
                                lorledor1SecondDataUpdate = false;
                            }

                            // A contact using the one-second update counts only toward the
                            // one-second check. One without it counts only toward the 30-second
                            // check, and only when its sample_time is under 30. For example, nine
                            // other contacts at sample_time 10 give count 9, and 9 < 10 passes. A
                            // tenth such contact makes count 10 and fails.
                            if (lorledor1SecondDataUpdate && checkType == SampleTimeTypeToCheck.OneSecDataUpdate)
                            {
                                count++;
                            }
                            else if (!lorledor1SecondDataUpdate && SampleTimeTypeToCheck.Sub30SecSampleTime == checkType)
                            {
                                val = configDriver.Parameters.get_Param("sample_time");
                                if (int.Parse(val) < 30) count++;
                            }
                        }
                    }
                }
            }
            switch (checkType)
            {
                case SampleTimeTypeToCheck.OneSecDataUpdate:
                    return count < 1;
                case SampleTimeTypeToCheck.Sub30SecSampleTime:
                    return count < 10;
            }
            return true;
        }

        /// <summary>
        /// Saves connections, then contacts, then drivers, and stops at the first failure.
        /// </summary>
        public static bool UpdateDatabase()
        {
            if (!ConnectionServices.UpdateDatabase()) return false;
            if (!InstrumentContactServices.UpdateDatabase()) return false;
            return DriverServices.UpdateDatabase();
        }

        private static bool UpdateDrivers()
        {
            ConfigConn cfgConn = null;
            DriverRt drv = null;
            bool bValue = false;

            // The pruning steps run on the caller's thread in this order. The method returns false
            // at the first failure, before any background work starts.
            if (!InstrumentContactServices.RemoveFlaggedInstrumentContacts()) return false;
            if (!DriverServices.RemoveChangedDrivers()) return false;
            if (!ConnectionServices.RemoveConnectionsWithoutConfig()) return false;
            if (!ConnectionServices.RemoveConnectionsWithoutDrivers()) return false;
            if (!DriverServices.StopDisabledDrivers()) return false;
            // Taken before the task so that the connections the task creates are added to these
            // collections. DCON serial goes into the serial collection, and Websocket into the
            // Ethernet one.
            IoConnCollection colIoConnSerial = ConnectionServices.GetIoConnectionsByType(ConnectionType.ModbusSerial);
            IoConnCollection colIoConnEthernet = ConnectionServices.GetIoConnectionsByType(ConnectionType.ModbusEthernet);
            // Polls every 100 ms until a previous update task has finished, then claims the flag
            // for this one.
            while (s_bUpdatingDrivers)
            {
                Thread.Sleep(TimeSpan.FromSeconds(0.1));
            }
            s_bUpdatingDrivers = true;
            // Driver starts, instrument ID changes and the status update are sent to the thread
            // that services the connections (the service timer's synchronizing object, the main
            // form); without one they run on the worker.
            ISynchronizeInvoke synchronizer = s_timService?.SynchronizingObject;
            Action<Action> dispatch = (Action action) =>
            {
                if (synchronizer != null) synchronizer.BeginInvoke(action, null);
                else action();
            };
            // The method returns true as soon as this task is queued. Failures inside the task do
            // not reach the caller.
            Task.Run(() =>
            {
                try
                {
                    // Copies the contacts into a fixed array so that the loop does not enumerate
                    // the live collection. This first pass makes sure each contact has an IO
                    // connection, created from a clone of its connection config by type, and a
                    // driver for its driver ID.
                    var arr = new DictionaryEntry[InstrumentContactServices.InstrumentContacts.Count];
                    InstrumentContactServices.InstrumentContacts.CopyTo(arr, 0);
                    foreach (var entry in arr)
                    {
                        var configInstrumentContact = entry.Value as ConfigInstrumentContact;

                        if (configInstrumentContact != null)
                        {
                            IoConn ioConn = null;
                            cfgConn = ConnectionServices.GetConnection(configInstrumentContact.ConnectionType, configInstrumentContact.ConnectionID);
                            IoConnCollection ioConnections = ConnectionServices.GetIoConnectionsByType(configInstrumentContact.ConnectionType);
                            if (ioConnections != null)
                            {
                                ioConn = ioConnections[configInstrumentContact.ConnectionID];
                            }
                            else
                            {
                                ioConn = null;
                            }
                            if (ioConn == null && cfgConn != null)
                            {
                                if (configInstrumentContact.ConnectionType == ConnectionType.ModbusSerial)
                                {
                                    ioConn = new Instrumentation.IO.IoConnSerialModbus(cfgConn.Clone() as ConfigConnSerial);
                                    colIoConnSerial.Add(ioConn);
                                }
                                else if (configInstrumentContact.ConnectionType == ConnectionType.ModbusEthernet)
                                {
                                    ioConn = new Instrumentation.IO.IoConnEthernetModbus(cfgConn.Clone() as ConfigConnEthernet);
                                    colIoConnEthernet.Add(ioConn);
                                }
                                else if (configInstrumentContact.ConnectionType == ConnectionType.DconSerial)
                                {
                                    ioConn = new IoConnDconSerial(cfgConn.Clone() as ConfigConnSerial);
                                    colIoConnSerial.Add(ioConn);
                                }
                                else if (configInstrumentContact.ConnectionType == ConnectionType.DconEthernet)
                                {
                                    ioConn = new IoConnDconEthernet(cfgConn.Clone() as ConfigConnEthernet);
                                    colIoConnEthernet.Add(ioConn);
                                }
                                else if (configInstrumentContact.ConnectionType == ConnectionType.Websocket && cfgConn.Enabled && configInstrumentContact.Enabled)
                                {
                                    ioConn = new IoConnWebsocket(cfgConn.Clone() as ConfigConnEthernet);
                                    colIoConnEthernet.Add(ioConn);
                                }
                            }
                            var config = DriverServices.Drivers[configInstrumentContact.DriverID];
                            if (ioConn != null)
                            {
                                drv = ioConn.Drivers.GetByDriverID(configInstrumentContact.DriverID) as DriverRt;
                                // A driver is built only when the connection has none with the
                                // contact's driver ID. It receives clones of the driver and
                                // contact configurations, so later edits to the originals do not
                                // reach it until the second pass copies them again.
                                if (config != null && drv == null)
                                {
                                    drv = Drivers.DriverFactory.MakeDriver(config.DriverType) as DriverRt;
                                    if (drv != null)
                                    {
                                        drv.DriverConfig = config.Clone() as ConfigDriver;
                                        drv.InstrumentContactConfig = configInstrumentContact.Clone() as ConfigInstrumentContact;
                                        ioConn.Drivers.Push(drv);
                                    }
                                }
                            }
                        }
                    }

                    // The second pass re-snapshots the contacts, updates changed configurations on
                    // the existing connections and drivers, and decides which drivers to start.
                    arr = new DictionaryEntry[InstrumentContactServices.InstrumentContacts.Count];
                    InstrumentContactServices.InstrumentContacts.CopyTo(arr, 0);
                    foreach (var entry in arr)
                    {
                        var configInstrumentContact = entry.Value as ConfigInstrumentContact;

                        if (configInstrumentContact != null)
                        {
                            IoConn ioConn = null;
                            cfgConn = ConnectionServices.GetConnection(configInstrumentContact.ConnectionType, configInstrumentContact.ConnectionID);
                            IoConnCollection ioConnections = ConnectionServices.GetIoConnectionsByType(configInstrumentContact.ConnectionType);
                            if (ioConnections != null)
                            {
                                ioConn = ioConnections[configInstrumentContact.ConnectionID];
                            }
                            else
                            {
                                ioConn = null;
                            }
                            var config = DriverServices.Drivers[configInstrumentContact.DriverID];
                            if (cfgConn != null && config != null && ioConn != null)
                            {
                                drv = ioConn.Drivers.GetByDriverID(config.DriverID) as DriverRt;
                                if (drv != null)
                                {
                                    bValue = false;
                                    // A modified connection config is pushed to the live
                                    // connection as a clone, and the driver is then marked for a
                                    // start.
                                    if (cfgConn.WasModified)
                                    {
                                        ioConn.Config = cfgConn.Clone() as ConfigConn;
                                        bValue = true;
                                    }
                                    // The driver receives fresh clones when it is stopped, when
                                    // the driver or contact config was modified, or when its
                                    // parameters have modified or new entries.
                                    if (drv.DriverState == DriverState.Stopped || config.WasModified || configInstrumentContact.WasModified || config.Parameters != null && (config.Parameters.HasModified || config.Parameters.HasNew))
                                    {
                                        // After a location change on a DCON connection, the
                                        // instrument is re-keyed under the ID reported by its
                                        // data-collector driver. It is removed under the old ID,
                                        // and the new ID is set on both the instrument and its
                                        // status before being added again. This runs on the
                                        // dispatch thread.
                                        if (!configInstrumentContact.PreviousLocationID.Equals(configInstrumentContact.LocationID))
                                        {
                                            if (configInstrumentContact.ConnectionType.Equals(ConnectionType.DconEthernet)
                                                || configInstrumentContact.ConnectionType.Equals(ConnectionType.DconSerial))
                                            {
                                                var instrumentStatus = InstrumentContactServices.GetInstrumentContactStatus(configInstrumentContact.ContactID);
                                                var dcHandler = InstrumentContactServices.GetInstrumentDriver(instrumentStatus.InstrumentID);

                                                if (dcHandler is DriverRtDataCollectorBase lorledorDriver)
                                                {
                                                    var instrument = InstrumentServices.Items[instrumentStatus.InstrumentID];

                                                    dispatch(
                                                        (Action)(() =>
                                                        {
                                                            InstrumentServices.Items.Remove(instrument.InstrumentID);

                                                            instrument.InstrumentID = instrumentStatus.InstrumentID = lorledorDriver.GetInstrumentId();
                                                            InstrumentServices.Items.Add(instrument);
                                                        })
                                                    );
                                                }
                                            }
                                        }

                                        drv.DriverConfig = config.Clone() as ConfigDriver;
                                        drv.InstrumentContactConfig = configInstrumentContact.Clone() as ConfigInstrumentContact;
                                        bValue = true;
                                    }
                                    if (drv.DriverState == DriverState.Stopped)
                                    {
                                        // Always attempt to start a driver that hasn't been started yet
                                        bValue = true;
                                    }
                                    // Starts only when both the connection and the contact are
                                    // enabled.
                                    if (bValue && cfgConn.Enabled && configInstrumentContact.Enabled)
                                    {
                                        // drv is one variable shared by all loop iterations.
                                        // Copying it here means the dispatched action starts this
                                        // driver rather than whichever one drv holds when the
                                        // action runs.
                                        var driver = drv;
                                        dispatch(
                                            (Action)(() => driver.Start()));
                                    }
                                }
                            }
                        }
                    }

                    // Dispatched after all starts, so the error state is recomputed once per
                    // update.
                    dispatch(
                        (Action)(() =>
                        {
                            UpdateDataCollectionStatus();
                        })
                    );
                }
                catch (Exception ex)
                {
                    // The exception is logged and rethrown, which faults the task. The caller has
                    // already received true.
                    DiagnosticServices.Log(ex);
                    throw;
                }
                finally
                {
                    // Cleared even on failure, so that service ticks and later updates are not
                    // blocked.
                    s_bUpdatingDrivers = false;
                }
            });
            return true;
        }

        /// <summary>
        /// Sets the DataCollectionError state to true when any real-time driver that is not stopped
        /// has a contact status in error, and to false otherwise. The loops stop at the first
        /// driver in error. If that state is not in the system status, nothing happens.
        /// </summary>
        private static void UpdateDataCollectionStatus()
        {
            CurrentStateStatus currentStateStatus = null;
            var fError = false;

            foreach (IoConnCollection ioConns in ConnectionServices.IoConnCollections)
            {
                foreach (IoConn ioConn in ioConns)
                {
                    foreach (Driver driver in ioConn.Drivers)
                    {
                        if (driver is DriverRt
                            && (driver.DriverState != DriverState.Stopped)
                            && (driver.DriverState != DriverState.Stopped)
                            && ((DriverRt)driver).InstrumentContactStatus.InError()
                        )
                        {
                            fError = true;
                            break;
                        }
                    }

                    if (fError) break;
                }

                if (fError) break;
            }

            currentStateStatus = StatusServices.SystemStatus.AllStates[StateTypes.DataCollectionError];
            if (currentStateStatus != null) currentStateStatus.Update(fError);
        }

        /// <summary>
        /// Status changes are ignored when the license allows no instruments, so no status messages
        /// are sent in that case.
        /// </summary>
        private static void StatusServices_UpdatedStatus(object sender, EventArgsCurrentCompositeStateStatus<CurrentCompositeStateStatus> e)
        {
            if (MaxInstruments <= 0)
                return;

            s_bStatusesUpdated = true;
        }

        /// <summary>
        /// A removed status is handled the same way as an updated one.
        /// </summary>
        private static void StatusServices_RemovedStatus(object sender, EventArgsCurrentCompositeStateStatus<CurrentCompositeStateStatus> e)
        {
            StatusServices_UpdatedStatus(sender, e);
        }

        /// <summary>
        /// Stops the timer directly rather than through DataCollectionEnabled, so the connections'
        /// CommunicationsEnabled flags are left unchanged. Without a timer, nothing is logged.
        /// </summary>
        private static void LicenseMonitor_LicenseNotFound(object sender, EventArgs e)
        {
            string text = null;
            if (s_timService == null) return;
            s_timService.Enabled = false;
            text = Strings.LogRealTimeDisabledDueToInvalidLicense;
            LogServices.Write(NonUserNames.System, LogEntryType.Alert, text, false);
        }

        /// <summary>
        /// Goes through DataCollectionEnabled, which also re-enables communications on every
        /// connection. The alert is written even when no timer is set.
        /// </summary>
        private static void LicenseMonitor_LicenseFound(object sender, EventArgs e)
        {
            string text = null;

            if (MaxInstruments <= 0)
                return;

            DataCollectionEnabled = true;
            text = Strings.LogRealTimeEnabled;
            LogServices.Write(NonUserNames.System, LogEntryType.Alert, text, false);
        }

        /// <summary>
        /// Raised by SystemEvents on Windows and by the record timer elsewhere. An alert is logged
        /// only when the detector reports a change. The detector's flag is left set for the service
        /// tick to act on.
        /// </summary>
        private static void SystemEvents_TimeChanged(object sender, EventArgs e)
        {
            s_clockChangeDetector.CheckClock();
            if (!s_clockChangeDetector.HasClockChanged) return;

            LogServices.Write(NonUserNames.System, LogEntryType.Alert,
                string.Format(Strings.LogSystemClockChanged, s_dtRecentSystemTime, DateTime.Now), false);
        }

        /// <summary>
        /// Runs on every service timer tick and services every connection. A clock update is sent
        /// once a week and after a detected clock change, and a status update is sent after status
        /// events.
        /// </summary>
        private static void s_timService_Elapsed(object sender, ElapsedEventArgs e)
        {
            DateTime dtNow = default(DateTime);
            var bClockUpdateRequired = false;
            var bStatusUpdateRequired = false;
            // Skips the tick while a previous tick or a driver update task is still running.
            if (s_bServicing || s_bUpdatingDrivers) return;
            s_bServicing = true;

            try
            {
                dtNow = DateTime.Now;

                // A weekly clock update needs at least one whole day since the last one, a Sunday,
                // and a time of at least 03:30 (210 minutes). For example, after an update on
                // Sunday at 03:30, later ticks that day show 0 days and send nothing. The next
                // Sunday at 03:30 shows 7 days and sends one.
                var timeSpan = dtNow.Subtract(s_dtLastClockUpdate);
                if (timeSpan.Days > 0 && dtNow.DayOfWeek == DayOfWeek.Sunday)
                {
                    if (dtNow.TimeOfDay.TotalMinutes >= 210.0)
                    {
                        bClockUpdateRequired = true;
                        s_dtLastClockUpdate = dtNow;
                    }
                }

                // A detected clock change also forces a clock update, and Reset clears the change
                // so that it is handled once.
                if (s_clockChangeDetector.HasClockChanged)
                {
                    bClockUpdateRequired = true;
                    s_clockChangeDetector.Reset();
                }

                // Consumes the status flag, so one status update goes out for any number of status
                // events between ticks.
                bStatusUpdateRequired = s_bStatusesUpdated;
                if (s_bStatusesUpdated) s_bStatusesUpdated = false;

                foreach (IoConnCollection ioConns in ConnectionServices.IoConnCollections)
                {
                    if (ioConns == null) continue;

                    foreach (IoConn ioConn in ioConns)
                    {
                        if (ioConn == null) continue;

                        // The messages are sent to each connection before it is serviced on this
                        // tick.
                        if (bClockUpdateRequired) ioConn.SendMessage(new Instrumentation.Drivers.DriverMsgRtUpdateClock(), true);
                        if (bStatusUpdateRequired) ioConn.SendMessage(new Instrumentation.Drivers.DriverMsgRtUpdateStatus(), true);
                        ioConn.Service();
                    }
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }

            // Placed after the try block so that the guard is cleared whether or not the tick
            // failed.
            s_bServicing = false;
        }
    }
}
