using System;

namespace DortaTra.Database.XmlFiles
{
    /// <summary>
    /// Helpers for raising events held in delegate fields.
    /// </summary>
    public static class EventMgr
    {
        /// <summary>
        /// True when the event field holds at least one handler.
        /// </summary>
        public static bool HasListeners<T>(ref T handler) where T : Delegate
        {
            return null != handler && handler.GetInvocationList().Length > 0;
        }
    }
}
