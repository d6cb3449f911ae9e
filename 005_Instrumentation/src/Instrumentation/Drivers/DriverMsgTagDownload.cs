/*
 * A DriverMsgTagRt subtype that adds no state of its own; its parameterless constructor repeats
 * the base defaults of command ID -1, send time now, no delay or retries, a 500 ms timeout, and no
 * handlers or tag.
 */
using DortaTra.DataStructures.Instrumentation.Drivers;

namespace Instrumentation.Drivers
{
    public class DriverMsgTagDownload : DriverMsgTagRt
    {
        public DriverMsgTagDownload()
            : this(-1, Ticks.Now, 0, 0, 500, null, null, null)
        {
        }

        public DriverMsgTagDownload(int iCommandID, Ticks tksSendTime, int iDelay, int iRetries, int iTimeout,
            ResponseHandler delResponseHandler, TimeoutHandler delTimeoutHandler, object objTag)
            : base(iCommandID, tksSendTime, iDelay, iRetries, iTimeout, delResponseHandler, delTimeoutHandler, objTag)
        {
        }
    }
}
