using System;
using ApexZDriver.Communication;
using ApexZDriver.v101;
using ApexZDriver.v101.Concretes;
using LORLEDOR.Communication.Socket.Interfaces;
using LORLEDOR.DataStructures;

namespace LORLEDOR.Communication.Socket.Concretes
{
    /// <summary>
    /// Acts as a wrapper around the ApexZDriver class
    /// </summary>
    /// <remarks>Required to build up proper driver API call and also convert the resultant LORLEDOR format into that required by the remote interface</remarks>
    public partial class ApexZDriverTranslator_v101 : IApexZDriverTranslator, IDisposable
    {
        #region Public Fields
        /// <summary>
        /// Interface to communicate with the Apex instrument
        /// </summary>
        public DriverApexZ ApexZDriver;

        /// <summary>
        /// Utility library used to assist with socket communications 
        /// </summary>
        public SocketUtility utility;
        #endregion

        #region Private Fields

        /// <summary>
        /// Connecion to the instrument
        /// </summary>
        private ApexZInstrument instrument;

        /// <summary>
        /// Object used to block making driver API calls until an existing one has finished
        /// </summary>
        protected readonly object connectionLock = new object();

        /// <summary>
        /// List of all possible sample setting names available for the version of driver API in use
        /// </summary>
        public string[] SampleSettings = {
            "Hold Time",
            "Sample Time",
            "Initial Delay",
            "Sample Cycle"
        };

        /// <summary>
        /// List of all possible location setting names available for the version of driver API in use
        /// </summary>
        public string[] LocationSettings = {
            "Location Number"
        };

        /// <summary>
        /// List of all possible calibration setting names available for the version of driver API in use
        /// </summary>
        private string[] calibrationSettingNames =
        {
            "Model Name",
            "Product Name",
            "Calibration Due Date",
            "Serial Number",
            "Sensor Number",
            "Flow Rate",
            "Flow Unit",
            "Channel Labels",
            "Channel Thresholds",
            "Pwd Channel",
            "Pwd Enable",
            "Pwd Value"
        };

        /// <summary>
        /// List of all possible status names available for the version of driver API in use
        /// </summary>
        private string[] statusSettingNames =
        {
            "Firmware Version",
            "Clock",
            "Running State",
            "Users Enabled"
        };

        /// <summary>
        /// List of all possible current sample settings available for the version of driver API in use
        /// </summary>
        private string[] currentSettingNames =
        {
            "Sample Time",
            "Initial Delay",
            "Hold Time",
            "Sample Cycle",
            "Sample Mode",
            "Location Number",
            "Channel Max",
            "Channel Enables",
            "Channel Alarm High Enables",
            "Channel Alarm High Thresholds",
            "Channel Alarm Low Enables",
            "Channel Alarm Low Thresholds",
            "Channel Warning High Enables",
            "Channel Warning High Thresholds",
            "Channel Warning Low Enables",
            "Channel Warning Low Thresholds"
        };

        /// <summary>
        /// List of all possible record setting names available for the version of driver API in use
        /// </summary>
        private string[] recordSettings =
        {
            "Record Count"
        };
        #endregion

        /// <summary>
        /// Construct the API translator
        /// </summary>
        public ApexZDriverTranslator_v101()
        {
            // The shared socket utility instance performs all sample and status conversions done
            // by this translator.
            this.utility = SocketUtility.Instance;
            
        }

        /// <summary>
        /// Attach to the given instrument connection and create the matching driver
        /// </summary>
        /// <param name="instrument">Reference to runnign instrument connection</param>
        /// <param name="timeoutAdjustment">Amount to add/subtract from existing timeout</param>
        public virtual void LoadSettings(IApexZInstrumentBase instrument, int timeoutAdjustment)
        {
            // Only the v101 connection type is accepted; any other generation, or null, fails the
            // cast and is rejected before any field changes, so a failed call leaves the previous
            // connection and driver untouched.
            var i = instrument as ApexZInstrument;
            if (i == null)
            {
                throw new ArgumentException("Invalid instrument connection version given to this ApexZ driver translator");
            }
            this.instrument = i;
            // The driver is built only after the connection has been type-checked and stored, so
            // it always wraps the same instance that raises the events hooked up below.
            this.ApexZDriver = new DriverApexZ_101(this.instrument, timeoutAdjustment);

            // Handlers are attached after the driver exists, so no sample or status event is
            // translated before the driver is in place. Calling this again without Dispose adds
            // the handlers to the new connection a second time and leaves any old connection still
            // subscribed.
            this.instrument.OnNewData += ApexZInstrumentOnOnNewData;
            this.instrument.OnNewStatus += OnNotifyNewStatusChange;
        }

        /// <summary>
        /// Clean up object before destruction
        /// </summary>
        public virtual void Dispose()
        {
            // The field is copied to a local so the null check and both unsubscriptions act on the
            // same connection object.
            var i = this.instrument;
            if (i != null)
            {
                // Detaching the handlers stops the connection from holding a reference to this
                // translator and from raising further samples or status changes through it after
                // disposal.
                i.OnNewData -= ApexZInstrumentOnOnNewData;
                i.OnNewStatus -= OnNotifyNewStatusChange;
            }

            // Clearing the fields makes a second Dispose call a no-op, since the null check then
            // skips unsubscribing.
            this.instrument = null;
            this.ApexZDriver = null;
        }

        /// <summary>
        /// Called when new sample data detected from Apex
        /// </summary>
        public virtual event NewSampleEvent OnNewSample;

        /// <summary>
        /// Called when status information changes
        /// </summary>
        public virtual event NewStatusChangedEvent OnStatusChanged;
        #region Event Handlers
        /// <summary>
        /// Local implementation of event used to map disparate data format to that required by UI
        /// </summary>
        /// <param name="data"></param>
        private void ApexZInstrumentOnOnNewData(SimplifiedSample data)
        {
            // The raw sample is converted to the system's record format before it is raised; if
            // nothing is subscribed, the event is not raised.
            this.OnNewSample?.Invoke(this.utility.GetDeviceRecordFromRaw(data));
        }

        /// <summary>
        /// Local implementation of event used to translate and push status updates to UI
        /// between Apex and the system
        /// </summary>
        /// <param name="status"></param>
        protected void OnNotifyNewStatusChange(Status status)
        {
            // The status is converted into the dictionary form expected by subscribers; if nothing
            // is subscribed, the event is not raised.
            this.OnStatusChanged?.Invoke(this.utility.GetStatusDictionary(status));
        }
        #endregion
    }
}
