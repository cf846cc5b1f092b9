/*
 * Lists the threads of all processes: GetThreads takes a ToolHelp thread snapshot through
 * ProcessEntry's imports, walks it with Thread32First and Thread32Next, wraps a copy of each
 * THREADENTRY32 and closes the snapshot; ThreadID reads that copy.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace YATM.ToolHelp
{
	/// <summary>
	/// Un thread in esecuzione sul dispositivo, letto con la ToolHelp.
	/// </summary>
	public sealed class ThreadEntry
	{
		private THREADENTRY32 te;

		private ThreadEntry(THREADENTRY32 te)
		{
			this.te = te;
		}

		public uint ThreadID
		{
			get { return te.th32ThreadID; }
		}

		/// <summary>I thread di tutti i processi.</summary>
		public static ThreadEntry[] GetThreads()
		{
			IntPtr snapshot = ProcessEntry.CreateToolhelp32Snapshot(ProcessEntry.TH32CS_SNAPTHREAD, 0);
			if (snapshot == ProcessEntry.INVALID_HANDLE_VALUE)
				throw new WinCeException("CreateToolhelp32Snapshot failed", Marshal.GetLastWin32Error());
			ArrayList threads = new ArrayList();
			THREADENTRY32 te = new THREADENTRY32();
			// dwSize must be set before Thread32First; the struct copy made for each entry keeps
			// its values when te is filled again.
			te.dwSize = (uint)Marshal.SizeOf(typeof(THREADENTRY32));
			for (bool c = Thread32First(snapshot, ref te); c; c = Thread32Next(snapshot, ref te))
				threads.Add(new ThreadEntry(te));
			ProcessEntry.CloseToolhelp32Snapshot(snapshot);
			return (ThreadEntry[])threads.ToArray(typeof(ThreadEntry));
		}

		[DllImport("toolhelp.dll")]
		private static extern bool Thread32First(IntPtr hSnapshot, ref THREADENTRY32 lpte);

		[DllImport("toolhelp.dll")]
		private static extern bool Thread32Next(IntPtr hSnapshot, ref THREADENTRY32 lpte);
	}
}
