/*
 * Event data for a location given by name and index. It also carries two writable settings, a sync
 * switch and a target location ID, which a handler can change before the event returns.
 */
using System;


namespace Instrumentation.Drivers
{
    public class EventArgsDownloadLocationUnknown : EventArgs
    {
        private string m_sUnknownLocationName;
        private int m_iUnknownLocationIndex;

        private bool m_bSyncEnabled;
        private int m_iSyncToLocationId;

        public EventArgsDownloadLocationUnknown(string sLocationName, int iLocationIndex)
        {
            // A null name is stored as an empty string, so UnknownLocationName never returns null.
            if (sLocationName == null)
            {
                sLocationName = string.Empty;
            }
            m_sUnknownLocationName = sLocationName;

            m_iUnknownLocationIndex = iLocationIndex;

            // Syncing starts off, with the target location ID preset to 1.
            m_bSyncEnabled = false;
            m_iSyncToLocationId = 1;
        }

        public string UnknownLocationName
        {
            get
            {
                return m_sUnknownLocationName;
            }
        }

        public int UnknownLocationIndex
        {
            get
            {
                return m_iUnknownLocationIndex;
            }
        }

        public bool SyncLocationEnabled
        {
            get
            {
                return m_bSyncEnabled;
            }
            set
            {
                m_bSyncEnabled = value;
            }
        }

        public int SyncToLocationId
        {
            get
            {
                return m_iSyncToLocationId;
            }
            set
            {
                m_iSyncToLocationId = value;
            }
        }
    }
}
