using DortaTra.Core;

using DortaTra.Database.Instrumentation;

using DortaTra.DataStructures.Statuses;
using System.Globalization;


namespace DortaTra.Database.Statuses
{
    /// <summary>
    /// The class used for XML configuration of a real-time instrument status 
    /// </summary>
    public class ConfigStatusRealTimeInstrument : ConfigStatus
    {
        private int m_iInstrumentContactID;

        /// <summary>
        /// The construction for an real-time instrument configuration
        /// </summary>
        /// <param name="iInstrumentContactID">int: The instrument contact ID</param>
        public ConfigStatusRealTimeInstrument(int iInstrumentContactID)
        {
           m_iInstrumentContactID = iInstrumentContactID;
            string sStatusParam1 = "";

            // Invariant culture keeps the key independent of the current culture.
            sStatusParam1 = iInstrumentContactID.ToString(CultureInfo.InvariantCulture);


            // A composite key with the contact ID as the first parameter and no second parameter.
            m_statusKey = new StatusKey(StatusTypes.RealTimeInstrument, sStatusParam1, string.Empty, StateTypes.CompositeState);
        }


        /// <summary>
        /// The name  of the status configuration
        /// </summary>
        public override string Name
        {
            get
            {
                // The contact name is looked up on every read, so a renamed contact shows up on
                // the next read.
                return StatusType.Name + Strings.DataSetNameSeparator + InstrumentContactServices.GetInstrumentContactName(m_iInstrumentContactID);
            }
        }

        /// <summary>
        /// The instrument contact ID for the real-time instrument status
        /// </summary>
        public int InstrumentContactID
        {
            get
            {
                return m_iInstrumentContactID;
            }
        }

    }
}
