/*
 * Event data for instrument detection. EventArgsDetectInstrumentAddress carries only the bus
 * address that was probed. EventArgsDetectInstrument adds what was found there: the instrument
 * configuration, the counts of records and location names, and the maximum location name length.
 * All values are fixed at construction and are read-only.
 */
using System;

using DortaTra.DataStructures.Instrumentation.Devices;

namespace Instrumentation.Drivers
{
    public class EventArgsDetectInstrumentAddress : EventArgs
    {
        private int m_iAddress;

        public EventArgsDetectInstrumentAddress(int iInstrumentAddress)
        {
            m_iAddress = iInstrumentAddress;
        }

        public int InstrumentAddress
        {
            get
            {
                return m_iAddress;
            }
        }
    }

    public class EventArgsDetectInstrument : EventArgsDetectInstrumentAddress
    {
        private ConfigInstrument m_cfgInstrument;
        private int m_iRecordCount;
        private int m_iLocationNameCount;
        private int m_iMaxLocationNameLength;

        /// <summary>
        /// Stores the values without checks; the detector in this document can pass a null
        /// configuration when parsing the first register read failed, and a maximum name length of
        /// 0 when no location names were found.
        /// </summary>
        public EventArgsDetectInstrument(ConfigInstrument cfgInstrument, int iInstrumentAddress, int iRecordCount,
            int iLocationNameCount, int iMaxLocationNameLength)
            : base(iInstrumentAddress)
        {
            m_cfgInstrument = cfgInstrument;

            m_iRecordCount = iRecordCount;

            m_iLocationNameCount = iLocationNameCount;
            m_iMaxLocationNameLength = iMaxLocationNameLength;
        }

        public ConfigInstrument InstrumentConfig
        {
            get
            {
                return m_cfgInstrument;
            }
        }

        public int RecordCount
        {
            get
            {
                return m_iRecordCount;
            }
        }

        public int LocationNameCount
        {
            get
            {
                return m_iLocationNameCount;
            }
        }

        public int MaxLocationNameLength
        {
            get
            {
                return m_iMaxLocationNameLength;
            }
        }
    }
}
