using System;
using System.Runtime.InteropServices;

namespace YATM.Win32
{
	/// <summary>Reset e spegnimento del dispositivo.</summary>
	public sealed class Device
	{
		private const int POWER_STATE_OFF = 0x00020000;
		private const int POWER_STATE_RESET = 0x00800000;
		private const int POWER_FORCE = 0x00001000;

		private Device()
		{
		}

		[DllImport("coredll.dll")]
		private static extern int SetSystemPowerState(string psState, int stateFlags, int options);

		/// <param name="force">True to reset without waiting for the programs.</param>
		public static void ResetPocketPC(bool force)
		{
			SetSystemPowerState(null, POWER_STATE_RESET, force ? POWER_FORCE : 0);
		}

		/// <param name="force">True to power off without waiting for the programs.</param>
		public static void ShutDownPocketPC(bool force)
		{
			SetSystemPowerState(null, POWER_STATE_OFF, force ? POWER_FORCE : 0);
		}
	}
}
