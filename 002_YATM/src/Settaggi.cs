/*
 * Opens one registry key under LocalMachine in the constructor and keeps it for Salva and Carica
 * until Dispose closes it. Every failure is swallowed, so callers see only false or null.
 */
using System;
using System.Globalization;

using YATM.Win32;

namespace YATM
{
	/// <summary>Costruisce, salva e carica dal registro i Settaggi del Software</summary>
	public sealed class Settaggi : IDisposable
	{
		private const string CHIAVE_PROGRAMMA = @"Software\YaTM";

		private RegistryKey rkYaTM;
		private bool disposed = false;

		public Settaggi()
		{
			try
			{
				// A failure here leaves rkYaTM null, which Salva reports as false and Carica as
				// null, through the caught null dereference.
				rkYaTM = Registry.LocalMachine.CreateSubKey(CHIAVE_PROGRAMMA);
			}
			catch (Exception)
			{
			}
		}

		public bool Salva(string name, object value, RegistryValueKind valueKind)
		{
			try
			{
				if (rkYaTM == null)
					return false;
				rkYaTM.SetValue(name, value, valueKind);
				rkYaTM.Flush();
			}
			catch (Exception)
			{
				return false;
			}
			return true;
		}

		public object Carica(string name)
		{
			try
			{
				return rkYaTM.GetValue(name);
			}
			catch (Exception)
			{
				return null;
			}
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		private void Dispose(bool disposing)
		{
			// The disposed flag makes later Dispose calls close nothing more.
			if (disposed == false &&
			    (rkYaTM != null))
			{
				rkYaTM.Close();
				rkYaTM = null;
			}
			disposed = true;
		}

		internal static int Hash(string s)
		{
			int hash = 0;
			// Invariant lowercasing makes the hash case-insensitive, and the byte cast keeps only
			// each char's low 8 bits.
			char[] c = s.ToLower(CultureInfo.InvariantCulture).ToCharArray();
			for (int i = 0; i < c.Length; i++)
			{
				// For "a", the step is (0+3)*3333333+97 = 10000096. When the product wraps past
				// int range, the remainder turns negative, and Math.Abs returns it to
				// 0..899999999.
				hash = ((hash+3) * 3333333 + (byte)c[i]) % 900000000;
				hash = Math.Abs(hash);
			}
			return hash;
		}
	}
}
