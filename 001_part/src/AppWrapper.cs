/*
 * Bridges native server entry points to one managed AppPlugin held in static fields. mciInit
 * creates the plugin, and it must run first because every other method dereferences m_drv.
 * mciCreateDelegates then registers AppCallback's methods with the plugin once. The remaining
 * methods convert native pointers and arrays into managed values and call the matching plugin
 * method. They write results back through caller-supplied pointers, using memory from
 * StringToHGlobalAuto and OpcAlloc.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualC;

using NSPlugin;
using static OpcServerNative;

public class AppWrapper
{
    public static bool ServerItemsAreCreated = false;
    /// <summary>
    /// Guards mciCreateDelegates so callbacks are registered with the plugin at most once.
    /// </summary>
    public static bool DelegatesAreCreated = false;
    public static AppPlugin m_drv = null;
    public static NSPlugin.AddItem dlgCreateOneItem;

    public static void mciInit()
    {
        if (m_drv == null)
        {
            m_drv = new AppPlugin();
        }
    }

    public static void mciCreateDelegates()
    {
        AppCallback cb = null;

        AddItem handlerAddItem = null;
        DeleteItem handlerDeleteItem = null;
        ShutDownRequest handlerShutDownRequest = null;
        SetItemValue handlerSetItemValue = null;
        GetRefreshNeed handlerGetRefreshNeed = null;
        SetServerState handlerSetServerState = null;
        GetServerInfo handlerGetServerInfo = null;
        GetItemInfo handlerGetItemInfo = null;

        if (!DelegatesAreCreated)
        {
            // The flag is set before registration, so any later call skips the whole block.
            DelegatesAreCreated = true;

            cb = new AppCallback();

            handlerAddItem = new AddItem(cb.mAddItem);
            handlerDeleteItem = new DeleteItem(cb.mDeleteItem);
            handlerShutDownRequest = new ShutDownRequest(cb.mShutDownRequest);
            handlerSetItemValue = new SetItemValue(cb.mSetItemValue);
            handlerGetRefreshNeed = new GetRefreshNeed(cb.mGetRefreshNeed);
            handlerSetServerState = new SetServerState(cb.mSetServerState);
            handlerGetServerInfo = new GetServerInfo(cb.mGetServerInfo);
            handlerGetItemInfo = new GetItemInfo(cb.mGetItemInfo);

            m_drv.DefineCallbacks(handlerAddItem, handlerDeleteItem, handlerShutDownRequest, handlerSetItemValue, handlerGetRefreshNeed, handlerSetServerState, handlerGetServerInfo, handlerGetItemInfo);
        }
    }

    public static void mciShutdownSignal()
    {
        m_drv.ShutdownSignal();
    }

    public unsafe static int mciRefreshItems(int numItems, int* appHandles)
    {
        int i;
        int[] appHnds = null;

        // A negative numItems makes this allocation throw OverflowException, while zero passes an
        // empty array to the plugin. The native buffer must hold at least numItems handles.
        appHnds = new int[numItems];

        for (i = 0; i < numItems; i++)
        {
            appHnds[i] = appHandles[i];
        }

        return m_drv.RefreshItems(appHnds);
    }

    public unsafe static int mciGetPropertyValue(uint ItemHandle, uint PropID, tagVARIANT* Value)
    {
        uint propId;
        int err;
        Object wpProp = null;

        // pass wp to real worker
        err = m_drv.GetPropertyValue((int)ItemHandle, (int)PropID, ref wpProp);
        // A negative result is a failure code and is returned unchanged without touching Value.
        if (err >= 0)
        {
            IntPtr variant;
            if (wpProp == null)
            {
                // This only reassigns the local parameter, so the caller's VARIANT is left as it
                // was.
                Value = null;
            }
            else
            {
                variant = new IntPtr(Value);
                // Converts the managed property value and writes it straight into the caller's
                // VARIANT memory.
                Marshal.GetNativeVariantForObject(wpProp, variant);

                propId = PropID;
                // Property 1 keeps the converted VARIANT as is. Property 4 keeps the data but
                // overwrites the type tag with 64. Any other ID falls through and returns the
                // plugin's non-negative result.
                switch (propId)
                {
                    case 1:
                        return 0;

                    case 0x4:
                        Value->vt = 64;
                        return 0;
                }
            }
        }

        return err;
    }

    public unsafe static int mciBrowseGetFullItemID(char* szItemDataID, COpcString* currentBranch, char** szItemID)
    {
        int retVal;
        IntPtr ret;
        String itemId = null;

        // For an empty branch, a null char pointer builds String.Empty, so the plugin receives an
        // empty branch name rather than null.
        if (currentBranch->isEmpty())
        {
            retVal = m_drv.BrowseGetFullItemID(new String(szItemDataID), new String((char*)null), ref itemId);
        }
        else
        {
            retVal = m_drv.BrowseGetFullItemID(new String(szItemDataID), new String(currentBranch->sz), ref itemId);
        }

        // The full item ID is copied to unmanaged memory, and that pointer is stored through
        // szItemID regardless of retVal.
        ret = Marshal.StringToHGlobalAuto(itemId);

        *(IntPtr*)szItemID = ret;

        return retVal;
    }

    public unsafe static int mciBrowse(char* cPath, uint dwMaxElements, int dwFilter, char* cNameFilter, char* VendorFilter, char** ContPoint, uint* pdwCount, tagOPCBROWSEELEMENT** ppBrowseElements)
    {
        int elementsCount = 0;
        int x;
        tagOPCBROWSEELEMENT* elements;
        BrowseNodeInfo node = null;

        String newContinP = null;
        int retVal;
        IntPtr strName;
        IntPtr strId;
        IntPtr newContPoint;

        BrowseNodeInfo[] nodeList = null;

        // The caller's continuation point is copied in, and the plugin may replace it through the
        // ref argument.
        newContinP = new String(*ContPoint);
        retVal = m_drv.Browse(new String(cPath), (int)dwMaxElements, dwFilter, new String(cNameFilter), new String(VendorFilter), ref newContinP, ref elementsCount, ref nodeList);

        *pdwCount = (uint)elementsCount;

        // On failure only the count has been written, and the continuation point and element array
        // stay untouched.
        if (retVal < 0)
        {
            return retVal;
        }

        newContPoint = Marshal.StringToHGlobalAuto(newContinP);
        *ContPoint = (char*)newContPoint;
        // The buffer is zeroed so any field not set below reads as zero. For example, 3 nodes need
        // 3 * sizeof(tagOPCBROWSEELEMENT) bytes.
        elements = (tagOPCBROWSEELEMENT*)OpcAlloc((uint)(elementsCount * sizeof(tagOPCBROWSEELEMENT)));
        memset(elements, 0, (uint)(elementsCount * sizeof(tagOPCBROWSEELEMENT)));
        *ppBrowseElements = elements;

        for (x = 0; x < elementsCount; x++)
        {
            // nodeList must hold at least elementsCount entries, or this indexing throws.
            node = nodeList[x];

            elements[x].dwFlagValue = (uint)node.Flags;

            // Each name and item ID gets its own unmanaged copy, referenced from the element.
            strName = Marshal.StringToHGlobalAuto(node.Name);
            elements[x].szName = (char*)strName;

            strId = Marshal.StringToHGlobalAuto(node.ItemID);
            elements[x].szItemID = (char*)strId;
        }

        return retVal;
    }
}
