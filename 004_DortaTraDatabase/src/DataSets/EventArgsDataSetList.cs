/*
 * Event arguments that carry a ConfigDataSetList given to the constructor and exposed read-only
 * through the DataSetList property.
 */
using System;

namespace DortaTra.Database.DataSets
{
    public class EventArgsDataSetList : EventArgs
    {
        public EventArgsDataSetList(ConfigDataSetList cfgDataSetList)
        {
            m_cfgDataSetList = cfgDataSetList;
        }

        public ConfigDataSetList DataSetList
        {
            get { return m_cfgDataSetList; }
        }

        private ConfigDataSetList m_cfgDataSetList;
    }
}
