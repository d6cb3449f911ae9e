// Stand-in for the native side of the OPC DA server plug-in SDK: the server's item cache, its
// state and shutdown, and the COM allocator, with the native structs the managed bridge uses.
// The cache keeps every item the bridge adds with its value, quality and timestamp, in memory.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Threading;

/// <summary>OPC DA server states (OPCSERVERSTATE).</summary>
public enum tagOPCSERVERSTATE
{
    OPC_STATUS_RUNNING = 1,
    OPC_STATUS_FAILED = 2,
    OPC_STATUS_NOCONFIG = 3,
    OPC_STATUS_SUSPENDED = 4,
    OPC_STATUS_TEST = 5,
    OPC_STATUS_COMM_FAULT = 6
}

/// <summary>The server's item cache header. The items themselves are kept by OpcServerNative.</summary>
[StructLayout(LayoutKind.Sequential)]
public struct COpcDaCache
{
    public tagOPCSERVERSTATE State;
    public int ItemCount;
}

/// <summary>A native wide string.</summary>
[StructLayout(LayoutKind.Sequential)]
public unsafe struct COpcString
{
    public char* sz;

    public bool isEmpty()
    {
        return sz == null || *sz == '\0';
    }
}

/// <summary>An OLE VARIANT: the type tag, three reserved words and the value union.</summary>
[StructLayout(LayoutKind.Sequential)]
public struct tagVARIANT
{
    public ushort vt;
    public ushort wReserved1;
    public ushort wReserved2;
    public ushort wReserved3;
    public IntPtr data1;
    public IntPtr data2;
}

/// <summary>One element of a browse result (OPCBROWSEELEMENT).</summary>
[StructLayout(LayoutKind.Sequential)]
public unsafe struct tagOPCBROWSEELEMENT
{
    public char* szName;
    public char* szItemID;
    public uint dwFlagValue;
    public uint dwReserved;
    public IntPtr ItemProperties;
}

/// <summary>A copy of one cache item, as the server would hand it to its OPC clients.</summary>
public class OpcCacheItem
{
    public int Handle;
    public string ItemID;
    public object Value;
    public short Quality;
    public DateTime TimeStamp;
}

public static unsafe class OpcServerNative
{
    public const int S_OK = 0;
    public const int OPC_E_INVALIDHANDLE = unchecked((int)0xC0040001);
    public const int OPC_E_DUPLICATENAME = unchecked((int)0xC004000C);
    private const ushort VT_BSTR = 8;

    private static readonly object s_lock = new object();
    private static COpcDaCache* s_cache;
    private static readonly Dictionary<int, OpcCacheItem> s_items = new Dictionary<int, OpcCacheItem>();
    private static readonly List<int> s_order = new List<int>();

    /// <summary>Set once the server has been asked to shut down.</summary>
    public static readonly ManualResetEvent ShutdownRequested = new ManualResetEvent(false);
    public static string ShutdownReason;

    public static COpcDaCache* GetCache()
    {
        lock (s_lock)
        {
            if (s_cache == null)
            {
                s_cache = (COpcDaCache*)Marshal.AllocHGlobal(sizeof(COpcDaCache));
                s_cache->State = tagOPCSERVERSTATE.OPC_STATUS_NOCONFIG;
                s_cache->ItemCount = 0;
            }
            return s_cache;
        }
    }

    public static void SetState(COpcDaCache* cache, tagOPCSERVERSTATE state)
    {
        lock (s_lock)
        {
            cache->State = state;
        }
    }

    /// <summary>
    /// Marks the server as shutting down. The reason was written by the bridge with the platform's
    /// default character size, so it is read back the same way.
    /// </summary>
    public static void ShutdownServer(char* reason, bool bNotifyClients)
    {
        ShutdownReason = Marshal.PtrToStringAuto((IntPtr)reason);
        SetState(GetCache(), tagOPCSERVERSTATE.OPC_STATUS_SUSPENDED);
        ShutdownRequested.Set();
    }

    /// <summary>Allocates memory that the OPC client frees (CoTaskMemAlloc).</summary>
    public static void* OpcAlloc(uint size)
    {
        return (void*)Marshal.AllocCoTaskMem((int)size);
    }

    public static void* memset(void* dest, int value, uint count)
    {
        byte* p = (byte*)dest;
        for (uint i = 0; i < count; i++)
        {
            p[i] = (byte)value;
        }
        return dest;
    }

    /// <summary>
    /// Adds an item to the cache. Takes over the VARIANT's contents; itemID is a string written
    /// with the platform's default character size; the timestamp is a FILETIME (UTC).
    /// </summary>
    public static int AddCacheItem(COpcDaCache* cache, int appHandle, char* itemID, tagVARIANT* value, short quality, long ftTimeStamp)
    {
        string sItemID = Marshal.PtrToStringAuto((IntPtr)itemID);
        object objValue = TakeVariant(value);
        lock (s_lock)
        {
            foreach (OpcCacheItem other in s_items.Values)
            {
                if (other.Handle != appHandle && other.ItemID == sItemID)
                {
                    return OPC_E_DUPLICATENAME;
                }
            }
            if (!s_items.ContainsKey(appHandle))
            {
                s_order.Add(appHandle);
            }
            s_items[appHandle] = new OpcCacheItem { Handle = appHandle, ItemID = sItemID, Value = objValue, Quality = quality, TimeStamp = DateTime.FromFileTime(ftTimeStamp) };
            cache->ItemCount = s_items.Count;
        }
        return S_OK;
    }

    /// <summary>Sets the value, quality and timestamp of a cached item. Takes over the VARIANT's contents.</summary>
    public static int SetCacheItemValue(COpcDaCache* cache, int appHandle, tagVARIANT* value, short quality, long ftTimeStamp)
    {
        object objValue = TakeVariant(value);
        lock (s_lock)
        {
            OpcCacheItem item;
            if (!s_items.TryGetValue(appHandle, out item))
            {
                return OPC_E_INVALIDHANDLE;
            }
            item.Value = objValue;
            item.Quality = quality;
            item.TimeStamp = DateTime.FromFileTime(ftTimeStamp);
        }
        return S_OK;
    }

    /// <summary>Copies of the cached items in the order they were added.</summary>
    public static OpcCacheItem[] GetCacheItems(COpcDaCache* cache)
    {
        lock (s_lock)
        {
            List<OpcCacheItem> list = new List<OpcCacheItem>();
            foreach (int iHandle in s_order)
            {
                OpcCacheItem item = s_items[iHandle];
                list.Add(new OpcCacheItem { Handle = item.Handle, ItemID = item.ItemID, Value = item.Value, Quality = item.Quality, TimeStamp = item.TimeStamp });
            }
            return list.ToArray();
        }
    }

    private static object TakeVariant(tagVARIANT* value)
    {
        object objValue = Marshal.GetObjectForNativeVariant((IntPtr)value);
        if (value->vt == VT_BSTR && value->data1 != IntPtr.Zero)
        {
            Marshal.FreeBSTR(value->data1);
        }
        value->vt = 0;
        return objValue;
    }
}
