/*
 * Lists running processes from a ToolHelp snapshot and ends one by id. GetProcesses takes a
 * process snapshot, walks it with Process32First and Process32Next, wraps a copy of each
 * PROCESSENTRY32 in a ProcessEntry and closes the snapshot; the properties read that copy. Kill
 * opens the process by its id with terminate access. The snapshot imports and constants are
 * internal so ThreadEntry can use them.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace YATM.ToolHelp
{
	/// <summary>
	/// Un processo in esecuzione sul dispositivo, letto con la ToolHelp.
	/// </summary>
	public sealed class ProcessEntry
	{
		internal const uint TH32CS_SNAPPROCESS = 0x00000002;
		internal const uint TH32CS_SNAPTHREAD = 0x00000004;
		internal static readonly IntPtr INVALID_HANDLE_VALUE = new IntPtr(-1);
		private const uint PROCESS_TERMINATE = 0x0001;

		/// <summary>
		/// A copy taken at snapshot time; the properties do not change if the process later changes
		/// or exits.
		/// </summary>
		private PROCESSENTRY32 pe;

		private ProcessEntry(PROCESSENTRY32 pe)
		{
			this.pe = pe;
		}

		public string ExeFile
		{
			get { return pe.szExeFile; }
		}

		public uint ProcessID
		{
			get { return pe.th32ProcessID; }
		}

		public uint ThreadCount
		{
			get { return pe.cntThreads; }
		}

		/// <summary>Il nome dell'eseguibile.</summary>
		public override string ToString()
		{
			return pe.szExeFile;
		}

		/// <summary>I processi in esecuzione, nell'ordine della ToolHelp.</summary>
		public static ProcessEntry[] GetProcesses()
		{
			IntPtr snapshot = CreateToolhelp32Snapshot(TH32CS_SNAPPROCESS, 0);
			// An invalid snapshot throws with the native error code, which is available because
			// the import sets SetLastError.
			if (snapshot == INVALID_HANDLE_VALUE)
				throw new WinCeException("CreateToolhelp32Snapshot failed", Marshal.GetLastWin32Error());
			ArrayList processi = new ArrayList();
			PROCESSENTRY32 pe = new PROCESSENTRY32();
			pe.dwSize = (uint)Marshal.SizeOf(typeof(PROCESSENTRY32));
			// The same pe is filled on each step, but as a struct it is copied into each new
			// ProcessEntry, so earlier entries keep their values.
			for (bool c = Process32First(snapshot, ref pe); c; c = Process32Next(snapshot, ref pe))
				processi.Add(new ProcessEntry(pe));
			CloseToolhelp32Snapshot(snapshot);
			return (ProcessEntry[])processi.ToArray(typeof(ProcessEntry));
		}

		/// <summary>Termina il processo; uno già terminato resta com'è.</summary>
		public void Kill()
		{
			IntPtr processo = OpenProcess(PROCESS_TERMINATE, false, pe.th32ProcessID);
			// A zero handle means the process could not be opened, for instance because it has
			// already exited; then nothing happens and no error is raised.
			if (processo != IntPtr.Zero)
			{
				TerminateProcess(processo, 0);
				CloseHandle(processo);
			}
		}

		[DllImport("toolhelp.dll", SetLastError = true)]
		internal static extern IntPtr CreateToolhelp32Snapshot(uint dwFlags, uint th32ProcessID);

		[DllImport("toolhelp.dll")]
		internal static extern bool CloseToolhelp32Snapshot(IntPtr hSnapshot);

		[DllImport("toolhelp.dll")]
		private static extern bool Process32First(IntPtr hSnapshot, ref PROCESSENTRY32 lppe);

		[DllImport("toolhelp.dll")]
		private static extern bool Process32Next(IntPtr hSnapshot, ref PROCESSENTRY32 lppe);

		[DllImport("coredll.dll")]
		private static extern IntPtr OpenProcess(uint dwDesiredAccess, bool bInheritHandle, uint dwProcessId);

		[DllImport("coredll.dll")]
		private static extern bool TerminateProcess(IntPtr hProcess, uint uExitCode);

		[DllImport("coredll.dll")]
		private static extern bool CloseHandle(IntPtr hObject);
	}
}
