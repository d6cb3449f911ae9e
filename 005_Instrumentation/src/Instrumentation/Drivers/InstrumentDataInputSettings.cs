/*
 * Holds the settings for one instrument data input (location, channel, data type, aggregate
 * function, units and a virtual flag) and copies them onto a DataSetWriter. Enabled is kept here
 * but is not among the copied values.
 */
using DortaTra.DataStructures.DataSets;

using DortaTra.Database.DataSets;

namespace Instrumentation.Drivers
{
    public class InstrumentDataInputSettings
    {
        private bool m_bEnabled;

        private int m_iLocationID;

        private short m_siChannel;

        private DataType m_typeData;

        private AggregateFunctionType m_typeAggregate;

        private Units m_unitsData;

        private bool m_bIsVirtual;

        /// <summary>
        /// Defaults are location -1, channel 0, no data type, aggregate or units, and not virtual;
        /// Enabled is not assigned here and so starts false.
        /// </summary>
        public InstrumentDataInputSettings()
        {
            m_iLocationID = -1;
            m_siChannel = 0;

            m_typeData = DataTypes.None;

            m_typeAggregate = AggregateFunctionTypes.None;

            m_unitsData = UnitTypes.None;

            m_bIsVirtual = false;
        }

        public bool Enabled
        {
            get
            {
                return m_bEnabled;
            }
            set
            {
                m_bEnabled = value;
            }
        }

        public int LocationID
        {
            get
            {
                return m_iLocationID;
            }
            set
            {
                m_iLocationID = value;
            }
        }

        public short InstrumentChannel
        {
            get
            {
                return m_siChannel;
            }
            set
            {
                m_siChannel = value;
            }
        }

        public DataType DataType
        {
            get
            {
                return m_typeData;
            }
            set
            {
                m_typeData = value;
            }
        }

        public AggregateFunctionType AggregateType
        {
            get
            {
                return m_typeAggregate;
            }
            set
            {
                m_typeAggregate = value;
            }
        }

        public Units Units
        {
            get
            {
                return m_unitsData;
            }
            set
            {
                m_unitsData = value;
            }
        }

        public bool VirtualFlag
        {
            get
            {
                return m_bIsVirtual;
            }
            set
            {
                m_bIsVirtual = value;
            }
        }

        /// <summary>
        /// Writes every setting except Enabled onto the writer, overwriting its current values; a
        /// null writer is ignored.
        /// </summary>
        public void CopySettingsTo(DataSetWriter writer)
        {
            if (writer == null)
            {
                return;
            }

            writer.LocationID = m_iLocationID;
            writer.InstrumentChannel = m_siChannel;
            writer.DataType = m_typeData;
            writer.AggregateType = m_typeAggregate;
            writer.Units = m_unitsData;
            writer.VirtualFlag = m_bIsVirtual;
        }
    }
}
