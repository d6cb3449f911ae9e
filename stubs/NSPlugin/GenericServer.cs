// Stand-in for the managed half of the OPC DA server plug-in SDK: the callback delegates through
// which a plug-in drives the native server (add items, set values, state, shutdown), the
// GenericServer base that receives them, and AppPlugin, the plug-in that keeps the application's
// items and answers the native server's refresh, property and browse requests.
using System;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace NSPlugin
{
    /// <summary>
    /// Keeps the application's items in memory and passes them to the native server through
    /// callbacks that DefineCallbacks must set first. Until those callbacks are set, CreateItem and
    /// UpdateItem still store the data but return E_FAIL. Items sit in a dictionary keyed by handle
    /// and a list of handles in first-creation order, and one lock guards both. Creating an item
    /// again under a handle it already has replaces its data without moving it in that order.
    /// RefreshItems and GetPropertyValue read the stored data back, and RefreshItems sends it again
    /// through the SetItemValue callback. Browse builds branches from the '/'-separated item names
    /// below a path, drops repeats and pages the result with a continuation point that holds the
    /// index to resume from.
    /// </summary>
    public delegate int AddItem(int AppItemHandle, String ItemID, Object Value, short Quality, DateTime TimeStamp);
    public delegate int DeleteItem(int AppItemHandle);
    public delegate void ShutDownRequest(String reason);
    public delegate int SetItemValue(int AppItemHandle, Object Value, short Quality, DateTime TimeStamp);
    public delegate int GetRefreshNeed(int mode, int maxAge, ref int numHnd, ref IntPtr AppItemHandles);
    public delegate void SetServerState(int newState);
    public delegate int GetServerInfo(ref int state, ref int InstanceCount, ref IntPtr groupCounts);
    public delegate int GetItemInfo(String itemID, ref int GroupLinkCounter, ref int GroupActiveLinkCounter,
                                    ref int AppHandle, ref int ScanRate, ref int SamplingRate, ref Type DataType);

    /// <summary>One branch or item found by a browse.</summary>
    public class BrowseNodeInfo
    {
        public const int HasChildren = 1;
        public const int IsItem = 2;

        public int Flags;
        public String Name;
        public String ItemID;
    }

    /// <summary>Holds the callbacks into the native server.</summary>
    public class GenericServer
    {
        protected AddItem m_addItem;
        protected DeleteItem m_deleteItem;
        protected ShutDownRequest m_shutDownRequest;
        protected SetItemValue m_setItemValue;
        protected GetRefreshNeed m_getRefreshNeed;
        protected SetServerState m_setServerState;
        protected GetServerInfo m_getServerInfo;
        protected GetItemInfo m_getItemInfo;

        public void DefineCallbacks(AddItem addItem, DeleteItem deleteItem, ShutDownRequest shutDownRequest, SetItemValue setItemValue,
                                    GetRefreshNeed getRefreshNeed, SetServerState setServerState, GetServerInfo getServerInfo, GetItemInfo getItemInfo)
        {
            m_addItem = addItem;
            m_deleteItem = deleteItem;
            m_shutDownRequest = shutDownRequest;
            m_setItemValue = setItemValue;
            m_getRefreshNeed = getRefreshNeed;
            m_setServerState = setServerState;
            m_getServerInfo = getServerInfo;
            m_getItemInfo = getItemInfo;
        }
    }

    /// <summary>
    /// The application's plug-in. Items are named with '/' between branches.
    /// </summary>
    public class AppPlugin : GenericServer
    {
        public const int S_OK = 0;
        public const int OPC_E_INVALIDHANDLE = unchecked((int)0xC0040001);
        public const int OPC_E_INVALID_PID = unchecked((int)0xC0040203);
        public const int E_FAIL = unchecked((int)0x80004005);
        public const int OPC_READABLE = 1;

        private const char BranchSeparator = '/';
        private const int BrowseFilterAll = 1;
        private const int BrowseFilterBranches = 2;
        private const int BrowseFilterItems = 3;

        private class PluginItem
        {
            public int Handle;
            public string Name;
            public object Value;
            public short Quality;
            public DateTime TimeStamp;
        }

        private readonly object m_lock = new object();
        private readonly Dictionary<int, PluginItem> m_items = new Dictionary<int, PluginItem>();
        private readonly List<int> m_order = new List<int>();

        public bool IsShutDown { get; private set; }

        /// <summary>Keeps a new item and adds it to the native server through the AddItem callback.</summary>
        public int CreateItem(int handle, string name, object value, short quality, DateTime timeStamp)
        {
            lock (m_lock)
            {
                if (!m_items.ContainsKey(handle))
                {
                    m_order.Add(handle);
                }
                m_items[handle] = new PluginItem { Handle = handle, Name = name, Value = value, Quality = quality, TimeStamp = timeStamp };
            }
            return m_addItem == null ? E_FAIL : m_addItem(handle, name, value, quality, timeStamp);
        }

        /// <summary>Keeps the new data of an item and passes it on through the SetItemValue callback.</summary>
        public int UpdateItem(int handle, object value, short quality, DateTime timeStamp)
        {
            lock (m_lock)
            {
                PluginItem item;
                if (!m_items.TryGetValue(handle, out item))
                {
                    return OPC_E_INVALIDHANDLE;
                }
                item.Value = value;
                item.Quality = quality;
                item.TimeStamp = timeStamp;
            }
            return m_setItemValue == null ? E_FAIL : m_setItemValue(handle, value, quality, timeStamp);
        }

        public void ChangeServerState(int newState)
        {
            m_setServerState?.Invoke(newState);
        }

        public void RequestShutdown(string reason)
        {
            m_shutDownRequest?.Invoke(reason);
        }

        /// <summary>The native server is shutting down.</summary>
        public void ShutdownSignal()
        {
            IsShutDown = true;
        }

        /// <summary>Sends the current data of the given items again. Returns how many were sent.</summary>
        public int RefreshItems(int[] appHandles)
        {
            int numUpdated = 0;
            foreach (int handle in appHandles)
            {
                PluginItem item;
                lock (m_lock)
                {
                    if (!m_items.TryGetValue(handle, out item))
                    {
                        continue;
                    }
                }
                if (m_setItemValue != null && m_setItemValue(handle, item.Value, item.Quality, item.TimeStamp) >= 0)
                {
                    numUpdated++;
                }
            }
            return numUpdated;
        }

        /// <summary>
        /// Item properties: 1 data type (VARTYPE), 2 value, 3 quality, 4 timestamp (FILETIME as a
        /// 64-bit integer), 5 access rights.
        /// </summary>
        public int GetPropertyValue(int itemHandle, int propID, ref Object value)
        {
            PluginItem item;
            lock (m_lock)
            {
                if (!m_items.TryGetValue(itemHandle, out item))
                {
                    return OPC_E_INVALIDHANDLE;
                }
            }
            switch (propID)
            {
                case 1:
                    value = (short)Information.VarType(item.Value);
                    return S_OK;
                case 2:
                    value = item.Value;
                    return S_OK;
                case 3:
                    value = item.Quality;
                    return S_OK;
                case 4:
                    value = item.TimeStamp.ToFileTime();
                    return S_OK;
                case 5:
                    value = OPC_READABLE;
                    return S_OK;
            }
            return OPC_E_INVALID_PID;
        }

        public int BrowseGetFullItemID(String itemDataID, String currentBranch, ref String itemID)
        {
            if (String.IsNullOrEmpty(currentBranch))
            {
                itemID = itemDataID;
            }
            else
            {
                itemID = currentBranch.TrimEnd(BranchSeparator) + BranchSeparator + itemDataID;
            }
            return S_OK;
        }

        /// <summary>
        /// Lists the branches and items directly below path. With maxElements above zero at most
        /// that many are returned and continuationPoint tells where the next call goes on; it is
        /// empty when nothing is left.
        /// </summary>
        public int Browse(String path, int maxElements, int filter, String nameFilter, String vendorFilter,
                          ref String continuationPoint, ref int count, ref BrowseNodeInfo[] nodes)
        {
            string sPrefix = String.IsNullOrEmpty(path) ? String.Empty : path.TrimEnd(BranchSeparator) + BranchSeparator;
            List<BrowseNodeInfo> found = new List<BrowseNodeInfo>();
            HashSet<string> names = new HashSet<string>();

            lock (m_lock)
            {
                foreach (int handle in m_order)
                {
                    PluginItem item = m_items[handle];
                    if (!item.Name.StartsWith(sPrefix, StringComparison.Ordinal))
                    {
                        continue;
                    }
                    string sRest = item.Name.Substring(sPrefix.Length);
                    int iSep = sRest.IndexOf(BranchSeparator);
                    bool bIsBranch = iSep >= 0;
                    string sName = bIsBranch ? sRest.Substring(0, iSep) : sRest;

                    if ((filter == BrowseFilterBranches && !bIsBranch) || (filter == BrowseFilterItems && bIsBranch))
                    {
                        continue;
                    }
                    if (!String.IsNullOrEmpty(nameFilter) && !LikeOperator.LikeString(sName, nameFilter, CompareMethod.Text))
                    {
                        continue;
                    }
                    if (!names.Add((bIsBranch ? "B:" : "I:") + sName))
                    {
                        continue;
                    }
                    found.Add(new BrowseNodeInfo
                    {
                        Flags = bIsBranch ? BrowseNodeInfo.HasChildren : BrowseNodeInfo.IsItem,
                        Name = sName,
                        ItemID = bIsBranch ? sPrefix + sName : item.Name
                    });
                }
            }

            int iStart = 0;
            if (!String.IsNullOrEmpty(continuationPoint))
            {
                Int32.TryParse(continuationPoint, out iStart);
            }
            int iCount = Math.Max(0, found.Count - iStart);
            if (maxElements > 0 && iCount > maxElements)
            {
                iCount = maxElements;
            }
            continuationPoint = (iStart + iCount < found.Count) ? (iStart + iCount).ToString() : String.Empty;

            nodes = found.GetRange(Math.Min(iStart, found.Count), iCount).ToArray();
            count = iCount;
            return S_OK;
        }
    }
}
