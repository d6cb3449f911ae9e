/*
 * Hosts the data collector either as a Windows service or as a console process, with both modes
 * sharing one set of static components. Main picks the mode. Start logs unobserved task faults,
 * forces the en-US culture, builds the configuration (including WCF base addresses) and the
 * Logger, then creates the DataCollector and the WCF and WebSocket servers that both use it. In
 * console mode Start then blocks in a menu until the user enters 1. In service mode OnStart and
 * OnStop call Start and Stop.
 */
using LORLEDOR.Core;
using System;
using System.Configuration;
using System.Linq;
using System.ServiceModel.Configuration;
using System.Net;
using System.ServiceProcess;
using System.Threading.Tasks;
using System.Globalization;

namespace LORLEDOR.Service
{
    public class HostService
    {
        /// <summary>
        /// These statics are assigned by Start and read by the service wrapper, the menu and Stop,
        /// so they are null until Start has run.
        /// </summary>
        public static IConfigurationProvider ConfigurationProvider;
        public static DataCollector Collector;
        public static WCFService WCFServer;
        public static SocketService SocketServer;
        public static Logger Logger;

        /// <summary>
        /// For each service in the system.serviceModel/services section, writes the
        /// DataCollector.BaseAddresses setting, taken from the host's configured base addresses or,
        /// when there are none, built from the machine IP and the BaseAddressFormat and PortNumber
        /// settings.
        /// </summary>
        private static IConfigurationProvider AddBaseAddresses(IConfigurationProvider configurationProvider)
        {
            foreach (ServiceElement se in ((ServicesSection)ConfigurationManager.GetSection("system.serviceModel/services")).Services.OfType<ServiceElement>())
            {
                if (se.Host != null && se.Host.BaseAddresses.Count > 0)
                {
                    configurationProvider.Add("LORLEDOR.Service.DataCollector.BaseAddresses", string.Join(",", se.Host.BaseAddresses.OfType<BaseAddressElement>().Select(ba => ba.BaseAddress.Trim())));
                }
                else
                {
                    IPAddress ipAddress = Utility.GetIpAddress(configurationProvider);
                    string format = configurationProvider["LORLEDOR.Service.DataCollector.BaseAddressFormat"];
                    string port = configurationProvider["LORLEDOR.Service.DataCollector.PortNumber"];
                    string address = !string.IsNullOrEmpty(port)
                        ? $"{ipAddress?.ToString()}:{port}"
                        : ipAddress.ToString();
                    // The format gets the scheme as {0} and the address as {1}; the net.pipe entry
                    // always uses the bare IP, without the port.
                    string[] addresses = new string[]
                    {
                        string.Format(format, "net.tcp", address),
                        string.Format(format, "net.pipe", ipAddress),
                    };
                    configurationProvider.Add("LORLEDOR.Service.DataCollector.BaseAddresses", string.Join(",", addresses));
                }
            }

            return configurationProvider;
        }

        public class DataCollectorService : ServiceBase
        {
            private IConfigurationProvider configProvider;
            private Logger logger;
            private WCFService service;

            public DataCollectorService()
            {
                ServiceName = "LORLEDOR Data Collector";
            }

            /// <summary>
            /// Start assigns every static before these fields copy them.
            /// </summary>
            protected override void OnStart(string[] args)
            {
                base.OnStart(args);
                HostService.Start(args);
                service = HostService.WCFServer;
                logger = HostService.Logger;
                configProvider = HostService.ConfigurationProvider;
            }

            protected override void OnStop()
            {
                base.OnStop();
                HostService.Stop();
                service = null;
                logger = null;
                configProvider = null;
            }
        }

        private static void Main(string[] args)
        {
            // UserInteractive is false under the service control manager, and ServiceBase.Run then
            // blocks until the service stops.
            if (!Environment.UserInteractive)
            {
                using (DataCollectorService service = new DataCollectorService())
                {
                    ServiceBase.Run(service);
                }
            }
            else
            {
                Start(args);
            }
        }

        private static void Start(string[] args)
        {
            // Logs each inner exception of a faulted task nobody observed, then marks it observed
            // so the runtime's unobserved-exception policy does not act on it.
            TaskScheduler.UnobservedTaskException += (sender, e) =>
            {
                if (e.Exception.GetType() == typeof(AggregateException))
                {
                    AggregateException ex = e.Exception;
                    ex.Flatten();

                    foreach (Exception innerEx in ex.InnerExceptions)
                    {
                        Logger.Log($"Error: InstrumentHost Task Error\r\n{innerEx}", LogType.ERROR);
                    }
                }
                else
                {
                    Logger.Log($"Error: InstrumentHost Unexpected Exception\r\n{e.Exception}", LogType.ERROR);
                }

                e.SetObserved();
            };

            // Set before configuration is read and components are built, so all later parsing and
            // formatting use en-US.
            SetAppCulture();

            ConfigurationProvider = new ConfigurationProvider(ConfigurationManager.AppSettings);
            // Base addresses must be in the provider before the collector and WCF server receive
            // it below.
            ConfigurationProvider = AddBaseAddresses(ConfigurationProvider);
            Utility.DefaultApplicationFolder = ConfigurationProvider["LORLEDOR.Core.ApplicationFolder"];
            string logFilePath = ConfigurationProvider["LORLEDOR.Core.LoggingFilePath"];
            string logLevelText = ConfigurationProvider["LORLEDOR.Core.LoggingLevel"];
            LogType m_LogLevel;

            try
            {
                // Enum.Parse is case-sensitive here, so "info" or a missing setting falls back to
                // ERROR.
                m_LogLevel = (LogType)Enum.Parse(typeof(LogType), logLevelText);
            }
            catch (Exception)
            {
                m_LogLevel = LogType.ERROR;
            }

            Logger = new Logger(m_LogLevel, logFilePath);
            Logger.Log($"Application Path: {Utility.GetApplicationDataPath(null, ConfigurationProvider["Instrument.Data.Cache.Database.FileName"])}", LogType.INFO);

            Collector = new DataCollector(ConfigurationProvider, Logger);
            WCFServer = new WCFService(ConfigurationProvider, Logger, Collector);
            SocketServer = new SocketService(ConfigurationProvider, Logger, Collector);

            if (Environment.UserInteractive)
            {
                // WaitAll keeps Start, and so Main, from returning until the menu loop ends.
                Task task = Task.Factory.StartNew(() =>
                {
                    StartMenu(WCFServer);
                });

                Task.WaitAll(task);
            }
        }

        /// <summary>
        /// Makes en-US the current culture and the default for threads started later.
        /// </summary>
        private static void SetAppCulture()
        {
            CultureInfo culture = CultureInfo.GetCultures(CultureTypes.AllCultures)
                .FirstOrDefault(cl => cl.Name.Equals("en-US", StringComparison.InvariantCultureIgnoreCase));
            CultureInfo.CurrentCulture = culture;
            CultureInfo.DefaultThreadCurrentCulture = culture;
            CultureInfo.DefaultThreadCurrentUICulture = culture;
        }

        /// <summary>
        /// Loops until the line read is exactly "1"; any other text, including an empty line, is
        /// reported as invalid.
        /// </summary>
        private static void StartMenu(WCFService service)
        {
            string response = string.Empty;

            while (response != "1")
            {
                Logger.Log("Menu:\r\n    1) Quit\r\n\r\nEnter your selection:\r\n", LogType.INFO);
                response = Console.ReadLine();

                if (response != "1")
                {
                    Logger.Log("Invalid Selection, please try again.\r\n\r\n", LogType.INFO);
                }
            }
        }

        /// <summary>
        /// The servers are disposed before the collector they were built on, and Logger is cleared
        /// last, after the opening log line has used it.
        /// </summary>
        private static void Stop()
        {
            Logger.Log("Stopping service please wait.", LogType.INFO);

            WCFServer.Dispose();
            SocketServer.Dispose();
            Collector.Dispose();
            Logger = null;
        }
    }
}
