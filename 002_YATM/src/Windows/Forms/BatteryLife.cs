using System;
using System.Drawing;
using System.Windows.Forms;

namespace YATM.Windows.Forms
{
	/// <summary>
	/// Shows the battery's charge as a bar, read from the device each time it is drawn.
	/// </summary>
	public class BatteryLife : Control
	{
		private Color statusBarColor = Color.Green;

		/// <summary>The colour of the charged part.</summary>
		public Color StatusBarColor
		{
			get { return statusBarColor; }
			set
			{
				statusBarColor = value;
				this.Invalidate();
			}
		}

		/// <summary>Seconds of battery life left, negative when unknown.</summary>
		public int BatteryLifeTime
		{
			get { return Core.PowerStatus.BatteryLifeTime; }
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			Core.BATTERY_POWER_INFO_VERSION1 bi = Core.PowerStatus;
			Rectangle bordo = new Rectangle(0, 0, this.Width - 1, this.Height - 1);
			e.Graphics.Clear(this.BackColor);
			string testo = "?";
			// 255 means the charge is unknown, as with no battery
			if (bi.BatteryLifePercent <= 100)
			{
				using (Brush carica = new SolidBrush(statusBarColor))
				{
					e.Graphics.FillRectangle(carica, 1, 1, (this.Width - 2) * bi.BatteryLifePercent / 100, this.Height - 2);
				}
				testo = bi.BatteryLifePercent + "%";
			}
			using (Pen p = new Pen(this.ForeColor))
			{
				e.Graphics.DrawRectangle(p, bordo);
			}
			using (Brush b = new SolidBrush(this.ForeColor))
			{
				SizeF dimensione = e.Graphics.MeasureString(testo, this.Font);
				e.Graphics.DrawString(testo, this.Font, b, (this.Width - dimensione.Width) / 2, (this.Height - dimensione.Height) / 2);
			}
		}
	}
}
