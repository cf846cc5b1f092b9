using System;
using System.Runtime.InteropServices;

namespace YATM.ToolHelp
{
	/// <summary>
	/// Tempi dei thread e finestre dei processi.
	/// </summary>
	public sealed class Util
	{
		private Util()
		{
		}

		/// <summary>
		/// Creation, exit, kernel and user time of a thread; on the device a thread's id is also its
		/// handle. False when the thread is gone.
		/// </summary>
		public static bool GetThreadTimes(uint threadId, ref FILETIME creation, ref FILETIME exit, ref FILETIME kernel, ref FILETIME user)
		{
			return GetThreadTimes(new IntPtr(threadId), out creation, out exit, out kernel, out user);
		}

		/// <summary>Il processo che possiede la finestra, 0 se nessuno.</summary>
		public static uint TrovaProcId(IntPtr hWnd)
		{
			uint procId;
			GetWindowThreadProcessId(hWnd, out procId);
			return procId;
		}

		[DllImport("coredll.dll")]
		public static extern IntPtr GetWindow(IntPtr hWnd, WRELATIONSHIP relationship);

		[DllImport("coredll.dll")]
		private static extern bool GetThreadTimes(IntPtr hThread, out FILETIME lpCreationTime, out FILETIME lpExitTime,
			out FILETIME lpKernelTime, out FILETIME lpUserTime);

		[DllImport("coredll.dll")]
		private static extern uint GetWindowThreadProcessId(IntPtr hWnd, out uint lpdwProcessId);
	}
}
