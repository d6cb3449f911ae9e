/*
 * Extends Error with an optional numeric ErrorCode; the parameterless constructor leaves ErrorCode
 * null, while the other passes message to the base, which also records the stack.
 */
using System.Runtime.Serialization;
using DortaTra.WebServer.ExpressWrapper;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	public class LorledorMessageError : Error
	{
		[DataMember(IsRequired = false)] public decimal? ErrorCode { get; set; }
		public LorledorMessageError()
		{
			ErrorCode = null;
		}

		public LorledorMessageError(string message = "", decimal? errorCode = null) : base(message)
		{
			ErrorCode = errorCode;
		}
	}
}
