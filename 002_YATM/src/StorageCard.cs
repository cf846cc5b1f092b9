/*
 * Lists the storage cards and reports disk space. GetStorageCards walks the flash-card search from
 * note_prj.dll, turning each found name into a root-level DirectoryInfo and closing the search at
 * the end. GetDiskFreeSpace fills a DiskFreeSpace from GetDiskFreeSpaceEx for any path and throws
 * WinCeException with the native error when the call fails.
 */
using System;
using System.Collections;
using System.IO;
using System.Runtime.InteropServices;
using FILETIME = YATM.ToolHelp.FILETIME;

namespace YATM
{
	/// <summary>
	/// Le schede di memoria inserite nel dispositivo e il loro spazio libero.
	/// </summary>
	public sealed class StorageCard
	{
		/// <summary>
		/// The value FindFirstFlashCard returns when it finds nothing; the list then stays empty.
		/// </summary>
		private static readonly IntPtr INVALID_HANDLE_VALUE = new IntPtr(-1);

		private StorageCard()
		{
		}

		public struct DiskFreeSpace
		{
			public ulong FreeBytesAvailable;
			public ulong TotalBytes;
			public ulong TotalFreeBytes;
		}

		[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
		private struct WIN32_FIND_DATA
		{
			public uint dwFileAttributes;
			public FILETIME ftCreationTime;
			public FILETIME ftLastAccessTime;
			public FILETIME ftLastWriteTime;
			public uint nFileSizeHigh;
			public uint nFileSizeLow;
			public uint dwOID;
			/// <summary>
			/// The name is marshalled as a fixed field of 260 characters inside the struct.
			/// </summary>
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
			public string cFileName;
		}

		/// <summary>Le cartelle delle schede, un elemento per scheda; vuoto senza schede.</summary>
		public static DirectoryInfo[] GetStorageCards()
		{
			ArrayList schede = new ArrayList();
			WIN32_FIND_DATA fd;
			IntPtr ricerca = FindFirstFlashCard(out fd);
			if (ricerca != INVALID_HANDLE_VALUE)
			{
				do
				{
					// The separator is prepended, so a card named "Storage Card" gives "\Storage
					// Card".
					schede.Add(new DirectoryInfo(Path.DirectorySeparatorChar + fd.cFileName));
				}
				while (FindNextFlashCard(ricerca, out fd));
				FindClose(ricerca);
			}
			return (DirectoryInfo[])schede.ToArray(typeof(DirectoryInfo));
		}

		public static DiskFreeSpace GetDiskFreeSpace(string directoryName)
		{
			DiskFreeSpace dfs = new DiskFreeSpace();
			// The out arguments write straight into the struct's fields; SetLastError on the
			// import lets GetLastWin32Error report this call's error.
			if (!GetDiskFreeSpaceEx(directoryName, out dfs.FreeBytesAvailable, out dfs.TotalBytes, out dfs.TotalFreeBytes))
				throw new WinCeException("GetDiskFreeSpaceEx failed on " + directoryName, Marshal.GetLastWin32Error());
			return dfs;
		}

		[DllImport("note_prj.dll")]
		private static extern IntPtr FindFirstFlashCard(out WIN32_FIND_DATA lpFindFlashData);

		[DllImport("note_prj.dll")]
		private static extern bool FindNextFlashCard(IntPtr hFlashCard, out WIN32_FIND_DATA lpFindFlashData);

		[DllImport("coredll.dll")]
		private static extern bool FindClose(IntPtr hFindFile);

		[DllImport("coredll.dll", SetLastError = true)]
		private static extern bool GetDiskFreeSpaceEx(string directoryName, out ulong freeBytesAvailable, out ulong totalBytes, out ulong totalFreeBytes);
	}
}
