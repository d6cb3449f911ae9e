/*
 * Ties a data collector connection to the single instrument controller held by
 * InstrumentControllerService. The constructor hooks the driver queue's add, remove and clear
 * events and registers the connection with the service. Each driver queued here then gets an
 * instrument point on this connection, and the service learns of it through OnDriverAdded and
 * OnDriverRemoved. Derived classes set ConnectionPoint, supply default instrument settings and
 * report changed connection settings. Service opens on demand, pushing changed settings to the
 * controller and re-finding each driver's instrument, then services every queued driver.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ExpressDconTester.ExpressWrappers;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.DataStructures.Instrumentation.IO;
using DortaTra.Instrumentation.Drivers.Lorledor.DataCollector;

namespace DortaTra.Instrumentation.IO.DataCollector
{
    /// <summary>
    /// Base class for a data collector connection
    /// </summary>
    public abstract class IoConnDataCollectorBase : DataStructures.Instrumentation.IO.IoConn
    {
        #region Public Member Data

        /// <summary>
        /// Set by each derived constructor after this base constructor has run, so it is still null
        /// while the constructor below registers the connection. It stays null when the config is
        /// not the type that constructor expects, and OnOpen replaces it when settings change.
        /// </summary>
        public LORLEDOR.Communication.IConnectionPoint ConnectionPoint;

        /// <summary>
        /// Setting key name for IP address
        /// </summary>
        public const String IPAddressSettingKey = "IPAddress";

        /// <summary>
        /// Setting key name for Port number
        /// </summary>
        public const String PortSettingKey = "Port";

        /// <summary>
        /// Setting key name for Com port number
        /// </summary>
        public const String ComPortSettingKey = "Com Port";

        #endregion Public Member Data

        #region Private Member Data

        /// <summary>
        /// Starts Closed. It becomes Open in OnOpen or after a driver gets an instrument point, and
        /// returns to Closed in OnClose or when adding a driver's instrument fails.
        /// </summary>
        private Bribelio.Instrumentation.ConnectionState connectionState;

        #endregion Private Member Data

        #region Public Events

        public event Action<DriverRtDataCollectorBase> OnDriverAdded;

        public event Action<DriverRtDataCollectorBase> OnDriverRemoved;

        #endregion Public Events

        #region Constructors

        /// <summary>
        /// Hooking the queue events here sends later queue changes through DriverAdded,
        /// DriverRemoved and DriversCleared; registering subscribes the service to the two driver
        /// events.
        /// </summary>
        protected IoConnDataCollectorBase(ConfigConn cfgConn) : base(cfgConn)
        {
            connectionState = Bribelio.Instrumentation.ConnectionState.Closed;

            m_qDrivers.AddedItem += DriverAdded;
            m_qDrivers.RemovedItem += DriverRemoved;
            m_qDrivers.ClearedItems += DriversCleared;


            InstrumentControllerService.RegisterConnection(this);
        }

        private void DriversCleared(object sender, EventArgs e)
        {
            var instrumentController = InstrumentControllerService.InstrumentController;

            // Passes only this connection's cache connection id, leaving the other arguments null,
            // and removes every instrument returned.
            var instruments = instrumentController.GetInstruments(null, ConnectionPoint.CacheConnection.Id, null, null, null, null);

            foreach (var instrument in instruments)
            {
                InstrumentControllerService.RemoveInstrument(instrument);
            }
        }

        #endregion Constructors

        #region Method Definitions

        public override Bribelio.Instrumentation.ConnectionState State
        {
            get
            {
                return connectionState;
            }
        }

        /// <summary>
        /// Called repeatedly. A call made while the connection is not open first reopens it through
        /// Open, then each queued driver is serviced on every call.
        /// </summary>
        public override void Service()
        {
            if (!IsOpen())
            {
                Open();
            }

            foreach (DriverRtDataCollectorBase driverDataService in m_qDrivers)
            {
                driverDataService.Service();
            }
        }

        /// <summary>
        /// Unregistering runs before base disposal, so the service removes each queued driver's
        /// instrument and table entry; the connection point itself is removed from the controller
        /// last.
        /// </summary>
        public override void Dispose()
        {
            InstrumentControllerService.UnRegisterConnection(this);
            base.Dispose();
            InstrumentControllerService.InstrumentController.RemoveConnection(ConnectionPoint);
        }

        /// <summary>
        /// Returns true if connection is still in use
        /// </summary>
        protected override bool IsBusy => false;

        /// <summary>
        /// Internal VI setup
        /// </summary>
        /// <returns></returns>
        protected override bool OnOpen()
        {
            // The derived class returns only the keys whose configured value differs from the live
            // point. If only the port moved from 502 to 503, it yields one Port pair,
            // UpdateConnection returns a new point, and ResetInstrumentConnections moves each
            // driver onto its instrument there. With no changes nothing is sent, and the state
            // still becomes Open.
            var newConnectionSettings = ChangeConnectionSettings(m_cfgConn);

            if (newConnectionSettings.Any())
            {
                ConnectionPoint = InstrumentControllerService.InstrumentController.UpdateConnection(ConnectionPoint, newConnectionSettings);
                ResetInstrumentConnections();
            }
            connectionState = Bribelio.Instrumentation.ConnectionState.Open;
            return true;

        }

        protected abstract IEnumerable<KeyValuePair<string, string>> GetDefaultInstrumentSettings(ConfigInstrumentContact instrumentContactConfig);

        /// <summary>
        /// Returns the setting pairs that differ between the given config and ConnectionPoint; an
        /// empty result makes OnOpen keep the current point.
        /// </summary>
        protected abstract IEnumerable<KeyValuePair<string, string>> ChangeConnectionSettings(ConfigConn configConn);

        /// <summary>
        /// Internal VI closing, both HW and SW back down to a state where a
        /// new connection can be made, cleanly
        /// </summary>
        /// <returns></returns>
        protected override void OnClose()
        {
            foreach (DriverRtDataCollectorBase driverDataService in m_qDrivers)
            {
                driverDataService.Stop();
            }
            connectionState = Bribelio.Instrumentation.ConnectionState.Closed;
        }

        #endregion Method Definitions

        #region Driver collector methods

        /// <summary>
        /// Runs when the driver queue adds an item; null arguments and drivers that are not
        /// DriverRtDataCollectorBase are ignored. OnDriverAdded is raised only after
        /// InstrumentPoint is set, because the service keys its driver table by that point's Id.
        /// </summary>
        protected void DriverAdded(object sender, EventArgsDriver eventArgs)
        {
            if (eventArgs == null || eventArgs.Driver == null)
            {
                return;
            }

            var dcDriver = eventArgs.Driver as DriverRtDataCollectorBase;
            if (dcDriver == null)
            {
                return;
            }

            var instrumentPoint = AddDriverToInstrumentController(dcDriver);
            if (instrumentPoint == null)
            {
                connectionState = Bribelio.Instrumentation.ConnectionState.Closed;
                return;
            }

            dcDriver.InstrumentPoint = instrumentPoint;
            connectionState = Bribelio.Instrumentation.ConnectionState.Open;
            dcDriver.OnInstrumentRebuild += RebuildInstrument;

            if (OnDriverAdded != null)
            {
                OnDriverAdded(dcDriver);
            }

        }

        /// <summary>
        /// Detaches the rebuild handler and raises OnDriverRemoved, through which the service
        /// removes the driver's instrument from the controller and from its table.
        /// </summary>
        protected void DriverRemoved(object sender, EventArgsDriver eventArgs)
        {
            if (eventArgs == null || eventArgs.Driver == null)
            {
                return;
            }

            var dcDriver = eventArgs.Driver as DriverRtDataCollectorBase;
            if (dcDriver == null)
            {
                return;
            }

            dcDriver.OnInstrumentRebuild -= RebuildInstrument;

            if (OnDriverRemoved != null)
            {
                OnDriverRemoved(dcDriver);
            }
        }

        /// <summary>
        /// Stops the driver, removes its current instrument and registers a fresh one through the
        /// same location search, then starts the driver on the new point.
        /// </summary>
        protected void RebuildInstrument(DriverRtDataCollectorBase dataCollectorDriver)
        {
            dataCollectorDriver.Stop();
            InstrumentControllerService.RemoveInstrument(dataCollectorDriver.InstrumentPoint);

            dataCollectorDriver.InstrumentPoint = AddDriverToInstrumentController(dataCollectorDriver);

            dataCollectorDriver.Start();
        }

        #endregion Driver collector methods

        #region Private Methods

        private LORLEDOR.Instrument.Class.IInstrumentPoint AddDriverToInstrumentController(DriverRtDataCollectorBase dataCollectorDriver)
        {
            // Takes the first free location at or above the configured one: with LocationID 5 and
            // locations 5 and 6 in use, the instrument goes to 7.
            var locationId = dataCollectorDriver.InstrumentContactConfig.LocationID;
            while (InstrumentControllerService.IsLocationInUse(locationId))
            {
                locationId = locationId + 1;
            }

            var instrumentSettings = GetDefaultInstrumentSettings(dataCollectorDriver.InstrumentContactConfig);
            LORLEDOR.Instrument.Class.IInstrumentPoint newInstrumentPoint;
            try
            {
                newInstrumentPoint = InstrumentControllerService.AddInstrument(locationId.ToString(), ConnectionPoint,
                    instrumentSettings);
            }
            catch (LORLEDOR.Communication.InvalidLocationException lorledorConnectionException)
            {
                // The InvalidLocationException arrives unwrapped because the service rethrows the
                // task's inner exception; returning null makes DriverAdded mark the connection
                // Closed.
                Log(true, true, lorledorConnectionException.Message);
                return null;
            }
            return newInstrumentPoint;
        }

        private void ResetInstrumentConnections()
        {
            foreach (DriverRtDataCollectorBase driverDataService in m_qDrivers)
            {
                // Drivers that never got an instrument point are skipped; the rest look their
                // instrument up by Id on the current ConnectionPoint.
                if (driverDataService.InstrumentPoint == null)
                {
                    continue;
                }
                driverDataService.InstrumentPoint = ConnectionPoint.FindInstrument(driverDataService.InstrumentPoint.Id);
            }
        }

        #endregion Private Methods
    }
}
