using System;
using System.Runtime.InteropServices;

namespace YATM
{
	/// <summary>
	/// Memoria, processore e alimentazione del dispositivo.
	/// </summary>
	public sealed class Core
	{
		private Core()
		{
		}

		/// <summary>
		/// Marshalled by position. Sizes are in bytes; MemoryLoad is the percentage of physical
		/// memory in use.
		/// </summary>
		public struct MemoryStatus
		{
			internal uint Length;
			public int MemoryLoad;
			public ulong TotalPhysical;
			public ulong AvailablePhysical;
			public ulong TotalPageFile;
			public ulong AvailablePageFile;
			public ulong TotalVirtual;
			public ulong AvailableVirtual;
		}

		/// <summary>
		/// Marshalled by position, so fields must keep this order and width.
		/// </summary>
		public struct SystemInfo
		{
			public ushort ProcessorArchitecture;
			internal ushort Reserved;
			public uint PageSize;
			public IntPtr MinimumApplicationAddress;
			public IntPtr MaximumApplicationAddress;
			public UIntPtr ActiveProcessorMask;
			public uint NumberOfProcessors;
			public uint ProcessorType;
			public uint AllocationGranularity;
			public ushort ProcessorLevel;
			public ushort ProcessorRevision;
		}

		/// <summary>
		/// Marshalled by position. 255 in a byte and -1 in a time mean unknown; times are in
		/// seconds.
		/// </summary>
		public struct BATTERY_POWER_INFO_VERSION1
		{
			public PowerLineStatus ACLineStatus;
			public byte BatteryFlag;
			public byte BatteryLifePercent;
			internal byte Reserved1;
			public int BatteryLifeTime;
			public int BatteryFullLifeTime;
		}

		[DllImport("coredll.dll", EntryPoint = "GlobalMemoryStatus")]
		public static extern void GlobalMemoryStatusCE(out MemoryStatus msce);

		public static MemoryStatus GlobalMemoryStatus()
		{
			MemoryStatus ms;
			GlobalMemoryStatusCE(out ms);
			return ms;
		}

		[DllImport("coredll.dll", EntryPoint = "GetSystemInfo")]
		private static extern void GetSystemInfoCE(out SystemInfo si);

		public static SystemInfo GetSystemInfo()
		{
			SystemInfo si;
			GetSystemInfoCE(out si);
			return si;
		}

		[DllImport("coredll.dll")]
		private static extern bool GetSystemPowerStatusEx(out BATTERY_POWER_INFO_VERSION1 status, bool update);

		/// <summary>Lo stato attuale di alimentazione e batteria.</summary>
		public static BATTERY_POWER_INFO_VERSION1 PowerStatus
		{
			get
			{
				BATTERY_POWER_INFO_VERSION1 bi;
				GetSystemPowerStatusEx(out bi, true);
				return bi;
			}
		}
	}
}
