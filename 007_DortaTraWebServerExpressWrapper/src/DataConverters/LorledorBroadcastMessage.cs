/*
 * Pairs a LorledorBroadcasts kind with a Data payload of any type.
 */
using DortaTra.WebServer.ExpressWrapper;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	public class LorledorBroadcastMessage
	{
		public object Data { get; set; }
		public LorledorBroadcasts Type { get; set; }
	}
}
