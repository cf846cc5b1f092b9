// Stand-in for Microsoft.WindowsCE.Forms of the device, with only what YaTM calls: MessageWindow,
// a window that only receives messages. Here it is a hidden window of Mono's Windows Forms, so a
// message posted to its Hwnd (as the device stand-in's tray does) reaches WndProc.
using System;

namespace Microsoft.WindowsCE.Forms
{
	public struct Message
	{
		public IntPtr HWnd;
		public int Msg;
		public IntPtr WParam;
		public IntPtr LParam;
		public IntPtr Result;
	}

	public class MessageWindow : IDisposable
	{
		private Receiver receiver;

		public MessageWindow()
		{
			receiver = new Receiver(this);
			receiver.CreateControl();
		}

		public IntPtr Hwnd
		{
			get { return receiver.Handle; }
		}

		/// <summary>The text of the window.</summary>
		public string Text;

		protected virtual void WndProc(ref Message m)
		{
		}

		public void Dispose()
		{
			receiver.Dispose();
		}

		/// <summary>A control that is never shown: it only has a window.</summary>
		private class Receiver : System.Windows.Forms.Control
		{
			private MessageWindow owner;

			public Receiver(MessageWindow owner)
			{
				this.owner = owner;
				this.Visible = false;
			}

			protected override void WndProc(ref System.Windows.Forms.Message m)
			{
				Message message = new Message();
				message.HWnd = m.HWnd;
				message.Msg = m.Msg;
				message.WParam = m.WParam;
				message.LParam = m.LParam;
				owner.WndProc(ref message);
				m.Result = message.Result;
				base.WndProc(ref m);
			}
		}
	}
}
