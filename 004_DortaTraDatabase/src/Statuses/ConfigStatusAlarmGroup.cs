using DortaTra.DataStructures.Statuses;
using DortaTra.Core;
using DortaTra.Database.Alarming;

using DortaTra.DataStructures.Alarming;

using System.Globalization;

namespace DortaTra.Database.Statuses
{
    /// <summary>
    /// The class used for XML configuration of an alarm group status
    /// </summary>
    public class ConfigStatusAlarmGroup : ConfigStatus
    {
        private int m_iAlarmGroupId;

        /// <summary>
        /// The configuration of an alarm group status
        /// </summary>
        /// <param name="iAlarmGroupId"> int: The alarm group ID</param>
        public ConfigStatusAlarmGroup(int iAlarmGroupId)
        {
            m_iAlarmGroupId = iAlarmGroupId;
            string sStatusParam1 = "";

            // Invariant culture keeps the key text for a given ID independent of the current
            // culture.
            sStatusParam1 = iAlarmGroupId.ToString(CultureInfo.InvariantCulture);


            // The group status is a composite whose key holds the group ID as the first parameter
            // and an empty second parameter.
            m_statusKey = new StatusKey(StatusTypes.AlarmGroup, sStatusParam1, string.Empty, StateTypes.CompositeState);
        }

        /// <summary>
        /// The name of the status configuration
        /// </summary>
        public override string Name
        {
            get
            {
                ConfigAlarmTrigger trigger = null;
                trigger = AlarmServices.AlarmTriggers[m_iAlarmGroupId];
                // If the lookup yields null, the name is empty, not a partial string.
                if (trigger == null)
                {
                    return string.Empty;
                }

                return StatusType.Name + Strings.DataSetNameSeparator + trigger.Name;

            }
        }

        /// <summary>
        /// The alarm group ID.
        /// </summary>
        public int AlarmGroupId
        {
            get
            {
                return m_iAlarmGroupId;
            }
        }

        
    }

    /// <summary>
    /// The class used for XML configuration of an alarm group status's state
    /// </summary>
    public class ConfigStatusAlarmGroupState : ConfigStatusAlarmGroup
    {
        /// <summary>
        /// The construction for an alarm group status state configuration
        /// </summary>
        /// <param name="iAlarmGroupId">int: The status alarm group ID</param>
        /// <param name="typeState">StateType: The specific state of a composite state status</param>
        public ConfigStatusAlarmGroupState(int iAlarmGroupId, StateType typeState)
            : base(iAlarmGroupId)
        {
            // Reuses the group's type and parameters and replaces only the state type. Each state
            // key differs from the group key in that one part.
            m_statusKey = new StatusKey(m_statusKey.StatusType, m_statusKey.StatusParam1, m_statusKey.StatusParam2, typeState);
        }

        /// <summary>
        /// The name  of the status configuration
        /// </summary>
        public override string Name
        {
            get
            {
                // Produces status type name, separator, trigger name, separator, state name. If
                // the trigger is missing, base.Name is empty and the result starts with the
                // separator.
                return base.Name + Strings.DataSetNameSeparator + StateType.Name;
            }
        }

        
    }

}
