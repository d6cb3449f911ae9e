/*
 * Holds an error's name, message and stack text, and each constructor records
 * Environment.StackTrace as it stood when the object was built.
 */
using System;
using System.Runtime.Serialization;
using DortaTra.WebServer.ExpressWrapper;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	public class Error
	{
		public string Name { get; set; }
		public string Message { get; set; }
		[DataMember(IsRequired = false)] public string Stack { get; set; }

		public Error()
		{
			Name = string.Empty;
			Message = string.Empty;
			Stack = Environment.StackTrace;
		}

		public Error(string message = "")
		{
			Name = string.Empty;
			Message = message;
			Stack = Environment.StackTrace;
		}
	}
}
