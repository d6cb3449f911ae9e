using System;
using System.Runtime.InteropServices;
using NSPlugin;
using static OpcServerNative;

unsafe partial class AppCallback
{
    public int mAddItem(int AppItemHandle, String ItemID, Object Value, short Quality, DateTime TimeStamp)
    {
        int retVal;
        tagVARIANT value;
        COpcDaCache* cache = GetCache();

        // The item ID is copied to unmanaged memory for the native call and freed after it; the
        // value is converted to a VARIANT that the native cache takes over.
        IntPtr ptr = Marshal.StringToHGlobalAuto(ItemID);
        Marshal.GetNativeVariantForObject(Value, new IntPtr(&value));
        // Items not yet measured carry DateTime.MinValue, before the FILETIME epoch: they go in as time 0.
        retVal = AddCacheItem(cache, AppItemHandle, (char*)(void*)ptr, &value, Quality, TimeStamp.Year < 1601 ? 0 : TimeStamp.ToFileTime());
        Marshal.FreeHGlobal(ptr);

        return retVal;
    }

    public int mSetItemValue(int AppItemHandle, Object Value, short Quality, DateTime TimeStamp)
    {
        tagVARIANT value;
        COpcDaCache* cache = GetCache();

        Marshal.GetNativeVariantForObject(Value, new IntPtr(&value));
        return SetCacheItemValue(cache, AppItemHandle, &value, Quality, TimeStamp.Year < 1601 ? 0 : TimeStamp.ToFileTime());
    }
};
