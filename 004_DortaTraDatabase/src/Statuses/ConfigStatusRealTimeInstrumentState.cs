/*
 * Extends a real-time instrument status config so that it stands for one state type of that
 * instrument contact, with the state type named after the base name.
 */
using DortaTra.DataStructures.Alarming;
using DortaTra.DataStructures.Statuses;


namespace DortaTra.Database.Statuses
{
	public class ConfigStatusRealTimeInstrumentState : ConfigStatusRealTimeInstrument
	{
		public ConfigStatusRealTimeInstrumentState(int iInstrumentContactID, StateType typeState) : base(iInstrumentContactID)
		{
			// Keeps the base key's status type and both parameters and changes only the state
			// type, which is what tells the sibling state configs of one contact apart.
			m_statusKey = new StatusKey(m_statusKey.StatusType, m_statusKey.StatusParam1, m_statusKey.StatusParam2, typeState);
		}


		public override string Name
		{
			get { return base.Name + Core.Strings.DataSetNameSeparator + base.StateType.Name; }
		}
	}
}
