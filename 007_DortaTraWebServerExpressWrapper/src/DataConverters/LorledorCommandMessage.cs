/*
 * Pairs a LorledorCommands kind with a payload of any type; Id and Error are optional strings
 * marked not to emit default values.
 */
using System.Runtime.Serialization;
using DortaTra.WebServer.ExpressWrapper;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	public class LorledorCommandMessage
	{
		public object Data { get; set; }
		[DataMember(IsRequired = false, EmitDefaultValue = false)] public string Error { get; set; }
		[DataMember(IsRequired = false, EmitDefaultValue = false)] public string Id { get; set; }
		public LorledorCommands Type { get; set; }
	}
}
