/*
 * Password change result whose Code and Message both start null, so an unset Code stays distinct
 * from Success, the enum's zero value.
 */
using System.Runtime.Serialization;
using DortaTra.WebServer.ExpressWrapper;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	public class LorledorPasswordResult
	{
		public LorledorPasswordCode? Code { get; set; }
		[DataMember(IsRequired = false)] public string Message { get; set; }

		public LorledorPasswordResult()
		{
			Code = null;
			Message = null;
		}
	}
}
