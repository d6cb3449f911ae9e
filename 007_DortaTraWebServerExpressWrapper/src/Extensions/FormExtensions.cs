using System;
using System.Windows.Forms;

namespace DortaTra.WebServer.ExpressWrapper
{
	/// <summary>
	/// Runs work on the thread of the client's main form, where the client's services expect to be
	/// called; on the calling thread when the form needs no invoke (no form, or no window yet).
	/// </summary>
	public static class FormExtensions
	{
		public static T UIThread<T>(this Form form, Func<T> func)
		{
			if (form != null && form.InvokeRequired)
				return (T)form.Invoke(func);
			return func();
		}

		public static void UIThread(this Form form, Action action)
		{
			if (form != null && form.InvokeRequired)
				form.Invoke(action);
			else
				action();
		}
	}
}
