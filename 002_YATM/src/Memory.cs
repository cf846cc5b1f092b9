/*
 * Allocates zero-filled blocks of the device's local heap through LocalAlloc and frees them
 * through LocalFree; the caller owns each returned handle until it passes it to FreeHLocal.
 */
using System;
using System.Runtime.InteropServices;

namespace YATM
{
	/// <summary>
	/// Memoria locale del dispositivo, azzerata all'allocazione.
	/// </summary>
	public sealed class Memory
	{
		private const uint LMEM_ZEROINIT = 0x0040;

		private Memory()
		{
		}

		public static IntPtr AllocHLocal(int cb)
		{
			return LocalAlloc(LMEM_ZEROINIT, (UIntPtr)(uint)cb);
		}

		public static void FreeHLocal(IntPtr hlocal)
		{
			LocalFree(hlocal);
		}

		[DllImport("coredll.dll")]
		private static extern IntPtr LocalAlloc(uint uFlags, UIntPtr uBytes);

		[DllImport("coredll.dll")]
		private static extern IntPtr LocalFree(IntPtr hMem);
	}
}
