using System;
using System.Drawing;
using System.Windows.Forms;

namespace YATM.Windows.Forms
{
	/// <summary>
	/// A bordered panel that shows its Text as a caption at its top.
	/// </summary>
	public class GroupBox : Panel
	{
		public GroupBox()
		{
			this.BorderStyle = BorderStyle.FixedSingle;
		}

		public override string Text
		{
			get { return base.Text; }
			set
			{
				base.Text = value;
				this.Invalidate();
			}
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			using (Brush b = new SolidBrush(this.ForeColor))
			{
				e.Graphics.DrawString(this.Text, this.Font, b, 2, 1);
			}
		}
	}
}
