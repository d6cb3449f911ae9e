/*
 * Tracks the latest value, display units and collection status of one configured data set, and
 * tells listeners what changed. Status arrives through UpdateStatus. Values arrive through
 * UpdateData or UpdateUnits, which convert into the data type's default units where possible and
 * then meet in OnUpdateData, which may itself call UpdateStatus to switch the state to Sampling.
 * Each update sets one-shot flags describing only the most recent notification, then raises
 * EndingUpdate and Updated before the more specific events. StatusColors and StatusMessages derive
 * what to show from the stored state, with the message set cached until an update marks it stale.
 */
using System;
using Bribelio.Core.Collections;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Statuses;
using DortaTra.Core;

namespace DortaTra.Database.DataSets
{
    public class CurrentData
    {
        /// <summary>
        /// Every event below is raised through an On method that catches and logs handler
        /// exceptions, so a failing listener does not abort an update.
        /// </summary>
        private EventHandler<EventArgs> EndingUpdateEvent;
        private EventHandler<EventArgs> UpdatedEvent;
        private EventHandler<EventArgs> ReceivedCurrentDataEvent;
        private EventHandler<EventArgs> ChangedUnitsEvent;
        private EventHandler<EventArgs> ChangedStatusEvent;
        private EventHandler<EventArgs> ChangedDataCollectionTypeEvent;
        public event EventHandler<EventArgs> EndingUpdate
        {
            add { EndingUpdateEvent += value; }
            remove { EndingUpdateEvent -= value; }
        }
        public event EventHandler<EventArgs> Updated
        {
            add { UpdatedEvent += value; }
            remove { UpdatedEvent -= value; }
        }
        public event EventHandler<EventArgs> ReceivedCurrentData
        {
            add { ReceivedCurrentDataEvent += value; }
            remove { ReceivedCurrentDataEvent -= value; }
        }
        public event EventHandler<EventArgs> ChangedUnits
        {
            add { ChangedUnitsEvent += value; }
            remove { ChangedUnitsEvent -= value; }
        }
        public event EventHandler<EventArgs> ChangedStatus
        {
            add { ChangedStatusEvent += value; }
            remove { ChangedStatusEvent -= value; }
        }
        public event EventHandler<EventArgs> ChangedDataCollectionType
        {
            add { ChangedDataCollectionTypeEvent += value; }
            remove { ChangedDataCollectionTypeEvent -= value; }
        }


        /// <summary>
        /// The configuration this object describes. The constructor refuses null, and this field
        /// alone defines equality and the hash code.
        /// </summary>
        private ConfigDataSet m_cfgDataSet;
        /// <summary>
        /// Latest value. Until real data arrives it is 0.0 stamped DateTime.MinValue, and a
        /// MinValue stamp is what marks a point as carrying no new data.
        /// </summary>
        private DataPoint m_dpValue;
        private Units m_unitsData;
        /// <summary>
        /// True only while a value received since collection last stopped is held. StatusColors and
        /// StatusMessages prefer the value over the error message and state whenever this is set.
        /// </summary>
        private bool m_bHasData;
        private DateTime m_dtLastUpdated;
        /// <summary>
        /// Starts at -1 and changes only through UpdateStatus.
        /// </summary>
        private Int32 m_iInstrumentContactID;
        private DataCollectionType m_typeDataCollection;
        /// <summary>
        /// Starts as Stopped and becomes Sampling automatically when the first real value arrives.
        /// </summary>
        private DataCollectionState m_iDataCollectionState;
        /// <summary>
        /// Never null. An empty string means no failure, as HasDataCollectionFailed checks.
        /// </summary>
        private String m_sErrorMessage;
        private StringSet m_colStatusMessages;
        /// <summary>
        /// Marks the cached m_colStatusMessages as stale, since StatusMessages rebuilds only when
        /// this is set.
        /// </summary>
        private bool m_bUpdateStatusMessages;
        /// <summary>
        /// Each status change sets the last two of these flags and clears the first two, and each
        /// data or units change does the reverse, so together they say what the latest Updated
        /// event was about.
        /// </summary>
        private bool m_bHasNewDataBeenReceived;
        private bool m_bHaveUnitsChanged;
        private bool m_bHasDataCollectionStatusChanged;
        private bool m_bHasDataCollectionTypeChanged;

        /// <summary>
        /// Shared by all instances and set once in the static constructor.
        /// </summary>
        private static StatusColors s_colorsGood;
        private static StatusColors s_colorsFailure;
        private static StatusColors s_colorsDisabled;


        //*******************************************************************
        // Constructor: CurrentData()
        //*******************************************************************
        public CurrentData(ConfigDataSet cfgDataSet)
        {
            if (cfgDataSet == null) { throw new ArgumentNullException("cfgDataSet"); }

            m_cfgDataSet = cfgDataSet;

            // Prefers the data type's default units for display. It falls back to the configured
            // units when the type has no default or the configured units cannot be converted into
            // it.
            m_unitsData = UnitServices.GetDefault(m_cfgDataSet.DataType);
            if (m_unitsData.Equals(UnitTypes.None) ||
                UnitServices.CanConvert(m_cfgDataSet.Units, m_unitsData) == false)
            {
                m_unitsData = m_cfgDataSet.Units;
            }

            // A placeholder point stamped MinValue. Because m_bHasData stays false, StatusColors
            // and StatusMessages ignore it.
            m_dpValue = new DataPoint(0.0, DateTime.MinValue,
                new Status(Convert.ToByte(0)));

            m_bHasData = false;
            m_bHasNewDataBeenReceived = false;
            m_bHaveUnitsChanged = false;
            m_bHasDataCollectionTypeChanged = false;
            m_bHasDataCollectionStatusChanged = false;
            m_iInstrumentContactID = -1;
            m_typeDataCollection = DataCollectionTypes.None;
            m_iDataCollectionState = DataCollectionState.Stopped;
            m_dtLastUpdated = DateTime.MinValue;
            m_sErrorMessage = String.Empty;
            m_colStatusMessages = new StringSet();
            // Set so that the first read of StatusMessages builds the set.
            m_bUpdateStatusMessages = true;
        }


        //*******************************************************************
        // Constructor: CurrentData()
        //*******************************************************************
        static CurrentData()
        {
            // Good uses StatusColors.Empty, while failures and a stopped collection borrow the
            // colours of the data collection error and shutdown states.
            s_colorsGood = StatusColors.Empty;
            s_colorsFailure = StateTypes.DataCollectionError.StatusColors;
            s_colorsDisabled = StateTypes.Shutdown.StatusColors;
        }


        //*******************************************************************
        // Property: Config
        //*******************************************************************
        public ConfigDataSet Config
        {
            get
            {
                return m_cfgDataSet;
            }
        }


        //*******************************************************************
        // Property: DataPoint
        //*******************************************************************
        public DataPoint DataPoint
        {
            get
            {
                return m_dpValue;
            }
        }


        //*******************************************************************
        // Property: Units
        //*******************************************************************
        public Units Units
        {
            get
            {
                return m_unitsData;
            }
        }


        //*******************************************************************
        // Property: LastUpdated
        //*******************************************************************
        public DateTime LastUpdated
        {
            get
            {
                return m_dtLastUpdated;
            }
        }


        //*******************************************************************
        // HasDataPoint()
        //*******************************************************************
        public bool HasDataPoint()
        {
            return m_bHasData;
        }


        //*******************************************************************
        // HasDataCollectionFailed()
        //*******************************************************************
        public bool HasDataCollectionFailed()
        {
            // A failure is any non-empty error message. The UpdateStatus overloads that take only
            // a state pass String.Empty and so clear it.
            return (m_sErrorMessage.Length > 0);
        }


        //*******************************************************************
        // HasNewDataBeenReceived()
        //*******************************************************************
        public bool HasNewDataBeenReceived()
        {
            // NOTE:
            //   This boolean is set after the UpdateData() method has been called.
            //   This ensures that it is only true for one event after new data
            //   has been received. On each new event, it is cleared if new 
            //   data has not been received.
            return m_bHasNewDataBeenReceived;
        }


        //*******************************************************************
        // HaveUnitsChanged()
        //*******************************************************************
        public bool HaveUnitsChanged()
        {
            // NOTE:
            //   This boolean is set after the UpdateData() method has been called.
            //   This ensures that it is only true for one event after new data
            //   has been received. On each new event, it is cleared if the units
            //   have not changed.
            return m_bHaveUnitsChanged;
        }


        //*******************************************************************
        // HasDataCollectionStatusChanged()
        //*******************************************************************
        public bool HasDataCollectionStatusChanged()
        {
            // Set by a status change and cleared by the next data or units change, so it describes
            // only the most recent update.
            return m_bHasDataCollectionStatusChanged;
        }


        //*******************************************************************
        // HasDataCollectionTypeChanged()
        //*******************************************************************
        public bool HasDataCollectionTypeChanged()
        {
            // True only when the latest status change also changed the collection type. Any status
            // change without a type change, and any data or units change, clears it.
            return m_bHasDataCollectionTypeChanged;
        }


        //*******************************************************************
        // Property: InstrumentContactID
        //*******************************************************************
        public Int32 InstrumentContactID
        {
            get
            {
                return m_iInstrumentContactID;
            }
        }


        //*******************************************************************
        // Property: DataCollectionType
        //*******************************************************************
        public DataCollectionType DataCollectionType
        {
            get
            {
                return m_typeDataCollection;
            }
        }


        //*******************************************************************
        // Property: DataCollectionState
        //*******************************************************************
        public DataCollectionState DataCollectionState
        {
            get
            {
                return m_iDataCollectionState;
            }
        }


        //*******************************************************************
        // Property: DataCollectionErrorMessage
        //*******************************************************************
        public String DataCollectionErrorMessage
        {
            get
            {
                return m_sErrorMessage;
            }
        }


        //*******************************************************************
        // Property: StatusColors
        //*******************************************************************
        public StatusColors StatusColors
        {
            get
            {
                StatusColors colors = null;


                // Status color
                if (m_bHasData == true)
                {
                    // A held value decides alone: its status picks good or failure colours even
                    // while an error message is set.
                    if (m_dpValue.Status.IsGood())
                    {
                        colors = s_colorsGood;
                    }
                    else
                    {
                        colors = s_colorsFailure;
                    }
                }
                else if (HasDataCollectionFailed())
                {
                    // Without a value, an error message outranks the collection state.
                    colors = s_colorsFailure;
                }
                else if (m_iDataCollectionState == DataCollectionState.Stopped)
                {
                    // Stopped without an error shows the shutdown colours. Any other state without
                    // data, such as waiting for the first value, shows good.
                    colors = s_colorsDisabled;
                }
                else
                {
                    colors = s_colorsGood;
                }


                return colors;
            }
        }


        //*******************************************************************
        // Property: StatusMessages
        //*******************************************************************
        public ReadOnlyStringSet StatusMessages
        {
            get
            {
                if (m_bUpdateStatusMessages == true)
                {
                    // Only update if not currently updating
                    m_bUpdateStatusMessages = false;
                    // The flag is cleared before the rebuild, so reads between updates return the
                    // same cached content, and the set is emptied so old messages never carry
                    // over.
                    m_colStatusMessages.Clear();

                    if (m_bHasData == true)
                    {
                        // A held value with good status leaves the set empty, while a bad one
                        // contributes its own bad-status messages.
                        if (m_dpValue.Status.IsBad() == true)
                        {
                            m_colStatusMessages.AddRange(m_dpValue.Status.BadStatusMessages);
                        }
                    }
                    else if (HasDataCollectionFailed())
                    {
                        // Without data, the same precedence as StatusColors applies: error
                        // message, then Stopped, then waiting for data, each giving exactly one
                        // message.
                        m_colStatusMessages.Add(DataCollectionErrorMessage);
                    }
                    else if (m_iDataCollectionState == DataCollectionState.Stopped)
                    {
                        m_colStatusMessages.Add(Strings.DataCollectionStateStopped);
                    }
                    else
                    {
                        m_colStatusMessages.Add(Strings.DataCollectionStateWaitingForData);
                    }
                }


                return new ReadOnlyStringSet(m_colStatusMessages);
            }
        }


        //*******************************************************************
        // GetHashCode()
        //*******************************************************************
        public override Int32 GetHashCode()
        {
            // Hashes by configuration to match Equals, so two CurrentData objects for equal
            // configurations share a hash code.
            if (m_cfgDataSet == null)
            {
                return 0;
            }
            else
            {
                return m_cfgDataSet.GetHashCode();
            }
        }


        //*******************************************************************
        // UpdateStatus()
        //*******************************************************************
        public void UpdateStatus(DataCollectionState iCollectionState)
        {
            // Keeps the current type and instrument contact ID but passes an empty error message,
            // so any earlier error is cleared. The timestamp becomes DateTime.Now through the
            // overload it reaches.
            UpdateStatus(m_typeDataCollection, iCollectionState,
                String.Empty, m_iInstrumentContactID);
        }


        //*******************************************************************
        // UpdateStatus()
        //*******************************************************************
        public void UpdateStatus(DataCollectionState iCollectionState, DateTime dtTimestamp)
        {
            // Like the state-only overload, but the caller's timestamp becomes LastUpdated, and
            // only if something actually changes.
            UpdateStatus(m_typeDataCollection, iCollectionState,
                String.Empty, m_iInstrumentContactID, dtTimestamp);
        }


        //*******************************************************************
        // UpdateStatus()
        //*******************************************************************
        public void UpdateStatus(DataCollectionType typeCollection,
            DataCollectionState iCollectionState, String sErrorMessage,
            Int32 iInstrumentContactID)
        {
            // Stamps the change with the local current time.
            UpdateStatus(typeCollection, iCollectionState,
                sErrorMessage, iInstrumentContactID, DateTime.Now);
        }


        //*******************************************************************
        // UpdateStatus()
        //*******************************************************************
        public void UpdateStatus(DataCollectionType typeCollection,
            DataCollectionState iCollectionState, String sErrorMessage,
            Int32 iInstrumentContactID, DateTime dtTimestamp)
        {
            // Each field is compared separately. Any difference counts as a status change, and a
            // type change counts as both a status and a type change.
            bool bHasStatusChanged = false;
            bool bHasTypeChanged = false;


            // Change Type?
            if (m_typeDataCollection.Equals(typeCollection) == false)
            {
                m_typeDataCollection = typeCollection;
                bHasStatusChanged = true;
                bHasTypeChanged = true;
            }


            // Change Mode?
            if (m_iDataCollectionState != iCollectionState)
            {
                m_iDataCollectionState = iCollectionState;
                bHasStatusChanged = true;
            }


            // Change ErrorMessage?
            if (sErrorMessage == null) { sErrorMessage = String.Empty; }
            // A null message was turned into String.Empty just before, so m_sErrorMessage stays
            // non-null and null means the same as empty.
            if (m_sErrorMessage.Equals(sErrorMessage) == false)
            {
                m_sErrorMessage = sErrorMessage;
                bHasStatusChanged = true;
            }


            // Change Instrument Contact ID?
            if (m_iInstrumentContactID != iInstrumentContactID)
            {
                m_iInstrumentContactID = iInstrumentContactID;
                bHasStatusChanged = true;
            }


            // Clear Data if not collecting
            if (m_iDataCollectionState == DataCollectionState.Stopped)
            {
                // This runs even when nothing changed, and only the flag is dropped. m_dpValue
                // keeps the last value, but StatusColors and StatusMessages stop using it.
                m_bHasData = false;
            }


            // Notification
            if (bHasStatusChanged == true)
            {
                // Nothing in these blocks runs when all four inputs equal the stored ones, so
                // repeated identical calls neither move LastUpdated nor raise events.
                m_dtLastUpdated = dtTimestamp;
                m_bUpdateStatusMessages = true;
                m_bHasDataCollectionStatusChanged = true;
                m_bHasDataCollectionTypeChanged = bHasTypeChanged;
                // Data and units flags are cleared so that listeners of this update do not take it
                // for a new value.
                m_bHasNewDataBeenReceived = false;
                m_bHaveUnitsChanged = false;
            }
            if (bHasStatusChanged == true)
            {
                // Events go out in a fixed order: EndingUpdate, Updated, then
                // ChangedDataCollectionType if the type changed, then ChangedStatus. Every flag is
                // already set when the first one fires.
                OnEndingUpdate();
                OnUpdated();
            }
            if (bHasTypeChanged == true)
            {
                OnChangedDataCollectionType();
            }
            if (bHasStatusChanged == true)
            {
                OnChangedStatus();
            }
        }


        //*******************************************************************
        // UpdateData()
        //*******************************************************************
        public void UpdateData(DataPoint dpValue)
        {
            // Assumes the value is in the current display units and stamps its receipt with the
            // local current time.
            UpdateData(dpValue, DateTime.Now);
        }


        //*******************************************************************
        // UpdateData()
        //*******************************************************************
        public void UpdateData(DataPoint dpValue, Units unitsData)
        {
            UpdateData(dpValue, unitsData, DateTime.Now);
        }


        //*******************************************************************
        // UpdateData()
        //*******************************************************************
        public void UpdateData(DataPoint dpValue, DateTime dtReceived)
        {
            // Passing m_unitsData means the value is taken to be in the current display units.
            UpdateData(dpValue, m_unitsData, dtReceived);
        }


        //*******************************************************************
        // UpdateData()
        //*******************************************************************
        public void UpdateData(DataPoint dpValue, Units unitsData, DateTime dtReceived)
        {
            Units typeDataUnits = new Units();


            // Convert units first if required
            if (m_cfgDataSet != null)
            {
                // When the data type has default units and the given units convert into them, the
                // value is converted and the default becomes the units passed on. Otherwise the
                // value and units pass through unchanged, so a point in units that cannot be
                // converted is stored with those units.
                typeDataUnits = UnitServices.GetDefault(m_cfgDataSet.DataType);
                if (typeDataUnits.Equals(UnitTypes.None) == false &&
                    UnitServices.CanConvert(unitsData, typeDataUnits) == true)
                {
                    dpValue = new DataPoint(
                        UnitServices.Convert(dpValue.Value, unitsData, typeDataUnits),
                        dpValue.TimeStamp,
                        dpValue.Status);
                    unitsData = typeDataUnits;
                }
            }


            // Only the point's timestamp decides whether it counts as new data. A point stamped
            // DateTime.MinValue can at most change the units.
            OnUpdateData(dpValue, unitsData, dtReceived);
        }


        //*******************************************************************
        // UpdateUnits()
        //*******************************************************************
        public void UpdateUnits(Units unitsData)
        {
            Units typeDataUnits = new Units();
            DataPoint dpValue = new DataPoint();


            // Convert units first if required
            dpValue = m_dpValue;
            if (m_cfgDataSet != null)
            {
                typeDataUnits = UnitServices.GetDefault(m_cfgDataSet.DataType);
                // Requested units that convert into the data type's default are replaced by that
                // default, so asking for any such units settles on the default rather than on the
                // request.
                if (typeDataUnits.Equals(UnitTypes.None) == false &&
                    UnitServices.CanConvert(unitsData, typeDataUnits) == true)
                {
                    unitsData = typeDataUnits;
                }
                // The held value is converted from the old display units to the new ones. If no
                // data has arrived yet, the 0.0 placeholder is what gets converted.
                if (m_unitsData.Equals(unitsData) == false)
                {
                    dpValue = new DataPoint(
                        UnitServices.Convert(dpValue.Value, m_unitsData, unitsData),
                        dpValue.TimeStamp,
                        dpValue.Status);
                }
            }


            // The converted value is stored here and passed on without a timestamp, so a units
            // change never looks like newer data.
            m_dpValue = dpValue;
            // m_dtLastUpdated is passed back unchanged, and the MinValue stamp skips the data
            // branch of OnUpdateData. As a result LastUpdated, m_bHasData and the collection state
            // stay as they were, which is also why m_dpValue is assigned here rather than there.
            OnUpdateData(new DataPoint(dpValue.Value, DateTime.MinValue, dpValue.Status),
                unitsData, m_dtLastUpdated);
        }


        //*******************************************************************
        // OnUpdateData()
        //*******************************************************************
        private void OnUpdateData(DataPoint dpValue, Units unitsData, DateTime dtReceived)
        {
            // Common end of UpdateData and UpdateUnits: it records the units and any real value,
            // then raises the events that describe them.
            bool bUnitsHaveChanged = false;
            bool bHasNewDataBeenReceived = false;


            // Change in units?
            if (m_unitsData.Equals(unitsData) == false)
            {
                // A units change is recorded even when the point itself carries no new data.
                m_unitsData = unitsData;
                bUnitsHaveChanged = true;
            }


            // Save last recorded value
            if (dpValue.TimeStamp.Equals(DateTime.MinValue) == false)
            {
                // A real value arriving while not Sampling first switches the state through the
                // state-only UpdateStatus. That call also clears any error message and raises its
                // own EndingUpdate, Updated and ChangedStatus before the data events below.
                if (m_iDataCollectionState != DataCollectionState.Sampling)
                {
                    UpdateStatus(DataCollectionState.Sampling);
                }
                m_dpValue = dpValue;
                // LastUpdated takes the receipt time, overwriting the DateTime.Now stamp the
                // status switch may have just written. The point keeps its own timestamp.
                m_dtLastUpdated = dtReceived;
                m_bHasData = true;
                bHasNewDataBeenReceived = true;
                m_bUpdateStatusMessages = true;
            }


            // Trigger Updated event
            if (bHasNewDataBeenReceived == true || bUnitsHaveChanged == true)
            {
                // Status flags are cleared here, so after a value that switched the state to
                // Sampling, HasDataCollectionStatusChanged already reads false when this Updated
                // event fires.
                m_bHasDataCollectionStatusChanged = false;
                m_bHasDataCollectionTypeChanged = false;
                m_bHasNewDataBeenReceived = bHasNewDataBeenReceived;
                m_bHaveUnitsChanged = bUnitsHaveChanged;
                OnEndingUpdate();
                OnUpdated();
            }
            if (bHasNewDataBeenReceived == true)
            {
                // When one call both delivers data and changes units, ReceivedCurrentData is
                // raised before ChangedUnits.
                OnReceivedCurrentData();
            }
            if (bUnitsHaveChanged == true)
            {
                OnChangedUnits();
            }
        }


        //*******************************************************************
        // OnEndingUpdate()
        //*******************************************************************
        protected void OnEndingUpdate()
        {
            // The exception is logged and the update goes on. A throwing handler still stops later
            // handlers of the same event, because invoking a multicast delegate stops at the first
            // exception.
            try
            {
                if (EndingUpdateEvent != null) { EndingUpdateEvent(this, EventArgs.Empty); }
            }
            catch (Exception e)
            {
                Logging.DiagnosticServices.Log(e);
            }
        }


        //*******************************************************************
        // OnUpdated()
        //*******************************************************************
        protected void OnUpdated()
        {
            // Same guard as OnEndingUpdate. Both update paths raise Updated right after
            // EndingUpdate.
            try
            {
                if (UpdatedEvent != null) { UpdatedEvent(this, EventArgs.Empty); }
            }
            catch (Exception e)
            {
                Logging.DiagnosticServices.Log(e);
            }
        }


        //*******************************************************************
        // OnChangedDataCollectionType()
        //*******************************************************************
        protected void OnChangedDataCollectionType()
        {
            try
            {
                if (ChangedDataCollectionTypeEvent != null)
                { ChangedDataCollectionTypeEvent(this, EventArgs.Empty); }
            }
            catch (Exception e)
            {
                Logging.DiagnosticServices.Log(e);
            }
        }


        //*******************************************************************
        // OnChangedStatus()
        //*******************************************************************
        protected void OnChangedStatus()
        {
            try
            {
                if (ChangedStatusEvent != null)
                { ChangedStatusEvent(this, EventArgs.Empty); }
            }
            catch (Exception e)
            {
                Logging.DiagnosticServices.Log(e);
            }
        }


        //*******************************************************************
        // OnReceivedCurrentData()
        //*******************************************************************
        protected void OnReceivedCurrentData()
        {
            try
            {
                if (ReceivedCurrentDataEvent != null) { ReceivedCurrentDataEvent(this, EventArgs.Empty); }
            }
            catch (Exception e)
            {
                Logging.DiagnosticServices.Log(e);
            }
        }


        //*******************************************************************
        // OnChangedUnits()
        //*******************************************************************
        protected void OnChangedUnits()
        {
            try
            {
                if (ChangedUnitsEvent != null) { ChangedUnitsEvent(this, EventArgs.Empty); }
            }
            catch (Exception e)
            {
                Logging.DiagnosticServices.Log(e);
            }
        }


        //*******************************************************************
        // Equals()
        //*******************************************************************
        public bool Equals(CurrentData data)
        {
            if (data == null) { return false; }
            if (m_cfgDataSet == null) { return false; }

            // Equality is by configuration only: two objects wrapping equal ConfigDataSet values
            // are equal, whatever value or status they hold.
            return m_cfgDataSet.Equals(data.Config);
        }


        //*******************************************************************
        // Equals()
        //*******************************************************************
        public override bool Equals(Object obj)
        {
            // Null and objects of other types are never equal. Otherwise this defers to the typed
            // overload.
            return (obj != null) && obj is CurrentData && Equals((CurrentData)obj);
        }
    }
}
