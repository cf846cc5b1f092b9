/*
 * Puts one icon in the shell tray and raises Click when it is tapped. The constructor creates a
 * hidden message window, loads resource icon #101 and adds the icon with NIM_ADD, naming that
 * window and WM_NOTIFY_TRAY as the callback. ImpostaIcona later swaps the icon with NIM_MODIFY,
 * and Dispose removes it, destroys the initial icon and closes the window. ImpostaIcona and
 * Dispose share nid under one lock, and once disposed the icon is not modified again.
 */
using System;
using System.Runtime.InteropServices;
using Microsoft.WindowsCE.Forms;

namespace YATM
{
	/// <summary>
	/// L'icona di YaTM nella tray della shell. La shell notifica i tocchi sull'icona alla
	/// finestra dei messaggi, che solleva Click.
	/// </summary>
	public sealed class NotifyIcon : IDisposable
	{
		private const int WM_USER = 0x0400;
		/// <summary>
		/// The callback message id the shell posts for this icon: 0x0400 + 2001 = 3025.
		/// </summary>
		private const int WM_NOTIFY_TRAY = WM_USER + 2001;
		private const int WM_LBUTTONDOWN = 0x0201;
		private const uint ID_ICONA = 1;

		private FinestraMessaggi finestra;
		private NOTIFYICONDATA nid;
		private IntPtr iconaIniziale;
		private bool disposed = false;

		public event EventHandler Click;

		/// <param name="tip">Testo della finestra che riceve le notifiche.</param>
		public NotifyIcon(string tip)
		{
			finestra = new FinestraMessaggi(this);
			finestra.Text = tip;
			iconaIniziale = CaricaIcona("#101");
			// cbSize must hold the marshalled struct size before the first Shell_NotifyIcon call.
			nid.cbSize = Marshal.SizeOf(typeof(NOTIFYICONDATA));
			nid.hWnd = finestra.Hwnd;
			nid.uID = ID_ICONA;
			nid.uFlags = (uint)(TrayConstants.NIF_MESSAGE | TrayConstants.NIF_ICON);
			nid.uCallbackMessage = WM_NOTIFY_TRAY;
			nid.hIcon = iconaIniziale;
			Shell_NotifyIcon(TrayConstants.NIM_ADD, ref nid);
		}

		/// <summary>Carica una delle icone del programma, per id di risorsa ("#101").</summary>
		public IntPtr CaricaIcona(string id)
		{
			return LoadIcon(GetModuleHandle(null), id);
		}

		/// <summary>Mostra l'icona nella tray.</summary>
		public void ImpostaIcona(IntPtr icona)
		{
			lock (this)
			{
				if (disposed)
					return;
				// Only NIF_ICON is set, so NIM_MODIFY changes the icon and leaves the callback
				// message as it was.
				nid.uFlags = (uint)TrayConstants.NIF_ICON;
				nid.hIcon = icona;
				Shell_NotifyIcon(TrayConstants.NIM_MODIFY, ref nid);
			}
		}

		public void Dispose()
		{
			lock (this)
			{
				if (disposed)
					return;
				disposed = true;
				Shell_NotifyIcon(TrayConstants.NIM_DELETE, ref nid);
				DestroyIcon(iconaIniziale);
				finestra.Dispose();
			}
		}

		[DllImport("coredll.dll")]
		public static extern bool DestroyIcon(IntPtr hIcon);

		[DllImport("coredll.dll")]
		private static extern bool Shell_NotifyIcon(TrayConstants dwMessage, ref NOTIFYICONDATA pnid);

		[DllImport("coredll.dll")]
		private static extern IntPtr LoadIcon(IntPtr hInstance, string lpIconName);

		[DllImport("coredll.dll")]
		private static extern IntPtr GetModuleHandle(string lpModuleName);

		private sealed class FinestraMessaggi : MessageWindow
		{
			private NotifyIcon ni;

			public FinestraMessaggi(NotifyIcon ni)
			{
				this.ni = ni;
			}

			protected override void WndProc(ref Message m)
			{
				// The shell puts the mouse message in LParam; only a tap (left button down) raises
				// Click, and only when a handler is attached.
				if (m.Msg == WM_NOTIFY_TRAY && (int)m.LParam == WM_LBUTTONDOWN && ni.Click != null)
					ni.Click(ni, EventArgs.Empty);
				base.WndProc(ref m);
			}
		}
	}
}
