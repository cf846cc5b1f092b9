using System;
using System.Runtime.InteropServices;
using System.Text;

namespace YATM.Win32
{
	/// <summary>
	/// The value kinds, with the numbers of the native REG_ types. A value written with Unknown
	/// takes the kind of its value: DWord for an int, String otherwise.
	/// </summary>
	public enum RegistryValueKind : uint
	{
		Unknown = 0,
		String = 1,
		DWord = 4
	}

	/// <summary>Le chiavi radice del registro del dispositivo.</summary>
	public sealed class Registry
	{
		public static readonly RegistryKey LocalMachine = new RegistryKey(new IntPtr((long)RootKeys.LocalMachine), true);

		private Registry()
		{
		}
	}

	/// <summary>Una chiave del registro del dispositivo.</summary>
	public sealed class RegistryKey
	{
		private IntPtr handle;
		private bool radice;

		internal RegistryKey(IntPtr handle, bool radice)
		{
			this.handle = handle;
			this.radice = radice;
		}

		/// <summary>Opens the subkey, creating it when it is missing.</summary>
		public RegistryKey CreateSubKey(string subkey)
		{
			IntPtr nuova;
			uint disposizione;
			int errore = RegCreateKeyEx(handle, subkey, 0, null, 0, 0, IntPtr.Zero, out nuova, out disposizione);
			if (errore != 0)
				throw new WinCeException("RegCreateKeyEx failed", errore);
			return new RegistryKey(nuova, false);
		}

		public void SetValue(string name, object value, RegistryValueKind valueKind)
		{
			if (valueKind == RegistryValueKind.Unknown)
				valueKind = value is int ? RegistryValueKind.DWord : RegistryValueKind.String;
			byte[] data;
			if (valueKind == RegistryValueKind.DWord)
				data = BitConverter.GetBytes(Convert.ToInt32(value));
			else
				data = Encoding.Unicode.GetBytes(Convert.ToString(value) + "\0");
			int errore = RegSetValueEx(handle, name, 0, valueKind, data, data.Length);
			if (errore != 0)
				throw new WinCeException("RegSetValueEx failed", errore);
		}

		/// <summary>The value, or null when there is none: an int for a DWord, a string for a String.</summary>
		public object GetValue(string name)
		{
			RegistryValueKind tipo;
			int lunghezza = 0;
			if (RegQueryValueEx(handle, name, IntPtr.Zero, out tipo, null, ref lunghezza) != 0)
				return null;
			byte[] data = new byte[lunghezza];
			if (RegQueryValueEx(handle, name, IntPtr.Zero, out tipo, data, ref lunghezza) != 0)
				return null;
			if (tipo == RegistryValueKind.DWord)
				return BitConverter.ToInt32(data, 0);
			if (tipo == RegistryValueKind.String)
				return Encoding.Unicode.GetString(data).TrimEnd('\0');
			return data;
		}

		public void Flush()
		{
			RegFlushKey(handle);
		}

		public void Close()
		{
			if (!radice && handle != IntPtr.Zero)
			{
				RegCloseKey(handle);
				handle = IntPtr.Zero;
			}
		}

		[DllImport("coredll.dll")]
		private static extern int RegCreateKeyEx(IntPtr hKey, string lpSubKey, uint reserved, string lpClass, uint dwOptions,
			uint samDesired, IntPtr lpSecurityAttributes, out IntPtr phkResult, out uint lpdwDisposition);

		[DllImport("coredll.dll")]
		private static extern int RegSetValueEx(IntPtr hKey, string lpValueName, uint reserved, RegistryValueKind dwType, byte[] lpData, int cbData);

		[DllImport("coredll.dll")]
		private static extern int RegQueryValueEx(IntPtr hKey, string lpValueName, IntPtr lpReserved, out RegistryValueKind lpType, byte[] lpData, ref int lpcbData);

		[DllImport("coredll.dll")]
		private static extern int RegFlushKey(IntPtr hKey);

		[DllImport("coredll.dll")]
		private static extern int RegCloseKey(IntPtr hKey);
	}
}
