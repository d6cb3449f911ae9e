/*
 * Event arguments that carry one CurrentData instance, set in the constructor and read-only for
 * handlers.
 */
using System;

namespace DortaTra.Database.DataSets
{
    public class EventArgsCurrentData : System.EventArgs
    {
        public EventArgsCurrentData(CurrentData data)
        {
            m_currentData = data;
        }

        public CurrentData CurrentData { get { return m_currentData; } }

        private CurrentData m_currentData;
    }
}
