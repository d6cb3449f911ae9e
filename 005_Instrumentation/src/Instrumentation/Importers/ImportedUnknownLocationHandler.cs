/*
 * Delegate signature for handlers receiving a sender and EventArgsDownloadLocationUnknown.
 */
using Instrumentation.Drivers ;

namespace Instrumentation.Importers
{
	public delegate void ImportedUnknownLocationHandler(object sender, EventArgsDownloadLocationUnknown e) ;
}
