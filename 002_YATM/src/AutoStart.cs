using System;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;

namespace YATM
{
	/// <summary>
	/// Mette o toglie il collegamento a YaTM nella cartella di avvio del dispositivo.
	/// </summary>
	public sealed class AutoStart
	{
		private const string COLLEGAMENTO = "YaTM.lnk";

		private AutoStart()
		{
		}

		/// <summary>The shortcut's path in the startup folder, or null when there is no such folder.</summary>
		private static string Collegamento()
		{
			StringBuilder cartella = new StringBuilder(260);
			if (!SHGetSpecialFolderPath(IntPtr.Zero, cartella, (int)SpecialFolder.Startup, true))
				return null;
			return Path.Combine(cartella.ToString(), COLLEGAMENTO);
		}

		/// <summary>True when the shortcut is in place.</summary>
		public static bool Add()
		{
			string collegamento = Collegamento();
			return collegamento != null
				&& SHCreateShortcut(collegamento, "\"" + Assembly.GetExecutingAssembly().Location + "\"");
		}

		/// <summary>True when no shortcut is left.</summary>
		public static bool Remove()
		{
			try
			{
				string collegamento = Collegamento();
				if (collegamento == null)
					return false;
				if (File.Exists(collegamento))
					File.Delete(collegamento);
				return true;
			}
			catch (Exception)
			{
				return false;
			}
		}

		[DllImport("coredll.dll")]
		private static extern bool SHGetSpecialFolderPath(IntPtr hwndOwner, StringBuilder lpszPath, int nFolder, bool fCreate);

		[DllImport("coredll.dll")]
		private static extern bool SHCreateShortcut(string szShortcut, string szTarget);
	}
}
