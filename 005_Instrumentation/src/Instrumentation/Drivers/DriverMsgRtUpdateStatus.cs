/*
 * A message that carries only a driver ID and a tag, set in fields inherited from DriverMsg;
 * without arguments the ID is -1 and the tag is null.
 */
using DortaTra.DataStructures.Instrumentation.Drivers;

namespace Instrumentation.Drivers
{
    public class DriverMsgRtUpdateStatus : DriverMsg
    {
        public DriverMsgRtUpdateStatus()
            : this(-1, null)
        {
        }

        public DriverMsgRtUpdateStatus(int iDriverID, object objTag)
        {
            m_iDriverID = iDriverID;
            m_objTag = objTag;
        }
    }
}
