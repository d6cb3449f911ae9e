/*
 * Lists the five states that a Multitasking.Task moves through.
 */
namespace Bribelio.Core.Multitasking
{
	public enum TaskState
	{
		Stopped = 0,
		Starting = 1,
		Yielding = 2,
		Processing = 3,
		Stopping = 4
	}
}
