namespace Bribelio.Instrumentation
{
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Represents the method that will handle processing of binary input from a remote modbus slave.
	/// </summary>
	[SuppressMessage("Microsoft.Design", "CA1003:UseGenericEventHandlerInstances")]
	public delegate void ProcessBinaryInputHandler(object sender, ProcessBinaryInputEventArgs e);
}
