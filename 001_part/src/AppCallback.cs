/*
 * Handles native server callbacks for the managed plugin. Item deletion, refresh need, server info
 * and item info all return ResultNotSupported without touching their arguments. Server-state
 * changes are forwarded to the native cache. Shutdown requests pass the reason to the native
 * shutdown routine as a native string.
 */
using System;
using System.Runtime.InteropServices;
using NSPlugin;
using static OpcServerNative;

unsafe partial class AppCallback
{
    /// <summary>
    /// The unchecked cast is required because the hexadecimal literal is above int.MaxValue, so its
    /// bit pattern is kept as a negative HRESULT.
    /// </summary>
    private const int ResultNotSupported = unchecked((int)0xC0040406);

    public int mDeleteItem(int AppItemHandle)
    {
        return ResultNotSupported;
    }

    public void mSetServerState(int newState)
    {
        COpcDaCache* cache = GetCache();
        // The integer is cast directly to the native server-state enumeration, so callers must
        // pass that enumeration's numeric values.
        SetState(cache, (tagOPCSERVERSTATE)newState);
    }

    public void mShutDownRequest(String reason)
    {
        // The reason is copied into unmanaged memory so the native routine gets a character
        // pointer it can read.
        IntPtr ptr = Marshal.StringToHGlobalAuto(reason);
        char* rs = (char*)(void*)ptr;
        ShutdownServer(rs, true);
    }

    public int mGetRefreshNeed(int mode, int maxAge, ref int numHnd, ref IntPtr AppItemHandles)
    {
        return ResultNotSupported;
    }

    public int mGetServerInfo(ref int state, ref int InstanceCount, ref IntPtr groupCounts)
    {
        return ResultNotSupported;
    }

    public int mGetItemInfo(String itemID, ref int GroupLinkCounter, ref int GroupActiveLinkCounter,
                                ref int AppHandle, ref int ScanRate, ref int SamplingRate, ref Type DataType)
    {
        return ResultNotSupported;
    }
};
