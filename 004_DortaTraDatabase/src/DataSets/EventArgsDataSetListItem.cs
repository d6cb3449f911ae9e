/*
 * Event arguments carrying one ConfigDataSetListItem, stored at construction and exposed read-only
 * through DataSetListItem.
 */
using System;

namespace DortaTra.Database.DataSets
{
    public class EventArgsDataSetListItem : EventArgs
    {
        private ConfigDataSetListItem m_cfgItem;


        public EventArgsDataSetListItem(ConfigDataSetListItem cfgDataSetListItem)
        {
            m_cfgItem = cfgDataSetListItem;
        }


        public ConfigDataSetListItem DataSetListItem
        {
            get { return m_cfgItem; }
        }
    }
}
